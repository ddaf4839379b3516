' Holds one heading's order, level and text, and derives its tag label (level 2 gives H2) and its
' character length.
Namespace Models

    ''' <summary>
    ''' H1 から H4 の見出し
    ''' </summary>
    Public Class HeadingItem

        Public Property Order As Integer

        Public Property Level As Integer

        Public Property Text As String = String.Empty

        Public ReadOnly Property TagName As String
            Get
                Return "H" & Me.Level.ToString()
            End Get
        End Property

        Public ReadOnly Property CharCount As Integer
            Get
                If String.IsNullOrEmpty(Me.Text) Then
                    Return 0
                End If

                ' Length counts UTF-16 code units, so a character outside the Basic Multilingual
                ' Plane counts as two.
                Return Me.Text.Length
            End Get
        End Property

    End Class

End Namespace
