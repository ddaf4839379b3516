' Records what was fetched and extracted for one search-result site: request outcome, title, meta
' description, body text, image count and headings, with stored character counts. The heading
' counts and the display title are not stored but recomputed on each read from Headings and the
' title fields.
Namespace Models

    ''' <summary>
    ''' 1サイトぶんの取得結果
    ''' </summary>
    Public Class SerpPageResult

        Public Property Rank As Integer

        Public Property Url As String = String.Empty

        Public Property Domain As String = String.Empty

        Public Property SerpTitle As String = String.Empty

        Public Property IsSuccess As Boolean

        Public Property HttpStatusCode As Integer

        Public Property StatusText As String = String.Empty

        Public Property ErrorMessage As String = String.Empty

        Public Property PageTitle As String = String.Empty

        Public Property TitleCharCount As Integer

        Public Property MetaDescription As String = String.Empty

        Public Property DescriptionCharCount As Integer

        Public Property BodyText As String = String.Empty

        Public Property BodyCharCount As Integer

        Public Property ImageCount As Integer

        Public Property Headings As New List(Of HeadingItem)()

        ''' <summary>
        ''' Defaults to local time at construction, so it marks when the object was created unless
        ''' it is assigned later.
        ''' </summary>
        Public Property AnalyzedAt As DateTime = DateTime.Now

        Public ReadOnly Property H1Count As Integer
            Get
                ' Each per-level count rescans Headings on every read, and TotalHeadingCount
                ' counts every entry in the list, whatever its level.
                Return Me.Headings.Where(Function(h) h.Level = 1).Count()
            End Get
        End Property

        Public ReadOnly Property H2Count As Integer
            Get
                Return Me.Headings.Where(Function(h) h.Level = 2).Count()
            End Get
        End Property

        Public ReadOnly Property H3Count As Integer
            Get
                Return Me.Headings.Where(Function(h) h.Level = 3).Count()
            End Get
        End Property

        Public ReadOnly Property TotalHeadingCount As Integer
            Get
                Return Me.Headings.Count
            End Get
        End Property

        Public ReadOnly Property DisplayTitle As String
            Get
                ' Falls back from the page's own title to the search-result title and then to the
                ' domain, skipping blank or whitespace-only values. A fetch that left PageTitle
                ' empty still shows a label.
                If Not String.IsNullOrWhiteSpace(Me.PageTitle) Then
                    Return Me.PageTitle
                End If

                If Not String.IsNullOrWhiteSpace(Me.SerpTitle) Then
                    Return Me.SerpTitle
                End If

                Return Me.Domain
            End Get
        End Property

    End Class

End Namespace
