' Holds one progress report for an analysis run. Percent is either computed from the completed and
' total counts or fixed by the two-argument constructor. The report also carries the current URL,
' a message and the latest per-site result.
Namespace Models

    ''' <summary>
    ''' 解析進捗通知情報
    ''' </summary>
    Public Class AnalysisProgressInfo

        ''' <summary>件数から進捗率を求める通知情報を作る。</summary>
        Public Sub New()
        End Sub

        ''' <summary>件数によらず、指定した進捗率とメッセージを持つ通知情報を作る。</summary>
        Public Sub New(percent As Integer, message As String)
            _givenPercent = percent
            Me.Message = If(message, String.Empty)
        End Sub

        ''' <summary>
        ''' Stays null unless the two-argument constructor ran, and its presence makes Percent
        ''' ignore the counts.
        ''' </summary>
        Private ReadOnly _givenPercent As Integer?

        Public Property CompletedCount As Integer

        Public Property TotalCount As Integer

        Public Property CurrentUrl As String = String.Empty

        Public Property Message As String = String.Empty

        Public Property LatestResult As SerpPageResult

        Public ReadOnly Property Percent As Integer
            Get
                ' A percent given to the constructor is returned as given, ignoring the counts.
                If _givenPercent.HasValue Then Return _givenPercent.Value

                If Me.TotalCount <= 0 Then
                    Return 0
                End If

                ' CInt rounds, so 1 of 3 gives 33.33 → 33 and 2 of 3 gives 66.67 → 67. Values
                ' outside 0 to 100, such as when completed exceeds total, are clamped.
                Dim value As Integer = CInt(CDbl(Me.CompletedCount) / CDbl(Me.TotalCount) * 100.0)
                If value < 0 Then Return 0
                If value > 100 Then Return 100
                Return value
            End Get
        End Property

    End Class

End Namespace
