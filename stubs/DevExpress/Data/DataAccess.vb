' Stand-in for DevExpress's WinForms controls, built on Windows Forms: reading the rows of a data source and
' their field values, and the find box the grid and the tree list filter their rows with.
Imports DevExpress.XtraEditors

Namespace DevExpress.Data
    Friend NotInheritable Class DataAccess
        Private Sub New()
        End Sub

        ''' <summary>The rows of a list, list source (such as a DataTable) or other enumerable; none for Nothing.</summary>
        Friend Shared Function GetRows(dataSource As Object) As List(Of Object)
            Dim rows As New List(Of Object)()
            Dim source = dataSource
            Dim listSource = TryCast(source, IListSource)
            If listSource IsNot Nothing Then source = listSource.GetList()
            Dim items = TryCast(source, IEnumerable)
            If items IsNot Nothing Then
                For Each row In items
                    rows.Add(row)
                Next
            End If
            Return rows
        End Function

        ''' <summary>A field (property) of a row by name, Nothing when the row has no such field.</summary>
        Friend Shared Function GetValue(row As Object, fieldName As String) As Object
            If row Is Nothing OrElse String.IsNullOrEmpty(fieldName) Then Return Nothing
            Dim prop = TypeDescriptor.GetProperties(row).Find(fieldName, False)
            Return If(prop Is Nothing, Nothing, prop.GetValue(row))
        End Function

        ''' <summary>Whether a display text holds the find text, ignoring case.</summary>
        Friend Shared Function Matches(displayText As String, findText As String) As Boolean
            Return displayText IsNot Nothing AndAlso displayText.IndexOf(findText, StringComparison.CurrentCultureIgnoreCase) >= 0
        End Function
    End Class

    ''' <summary>The find box shown above a grid or tree list, with its prompt while empty.</summary>
    Friend Class FindPanel
        Inherits Panel

        Friend ReadOnly Box As New TextEdit()

        Friend Sub New()
            Dock = DockStyle.Top
            Padding = New Padding(4)
            Visible = False
            Box.Dock = DockStyle.Top
            Box.Properties.NullValuePromptShowForEmptyValue = True
            Controls.Add(Box)
            Height = Box.Height + Padding.Vertical
        End Sub

        Friend ReadOnly Property FindText As String
            Get
                Return Box.Text.Trim()
            End Get
        End Property

        Friend Sub Apply(alwaysVisible As Boolean, prompt As String)
            Visible = alwaysVisible
            Box.Properties.NullValuePrompt = prompt
        End Sub
    End Class
End Namespace
