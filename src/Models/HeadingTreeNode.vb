' A flat data row for a tree display of headings. It pairs node and parent identifiers with the
' heading's tag label, text and length, and with the rank, domain and URL of the site it came
' from.
Namespace Models

    ''' <summary>
    ''' 見出し一覧ツリー表示用ノード
    ''' </summary>
    Public Class HeadingTreeNode

        Public Property NodeId As Integer

        Public Property ParentId As Integer

        Public Property Rank As Integer

        Public Property TagLabel As String = String.Empty

        Public Property HeadingText As String = String.Empty

        Public Property CharCount As Integer

        Public Property Domain As String = String.Empty

        Public Property Url As String = String.Empty

    End Class

End Namespace
