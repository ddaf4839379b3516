' Stand-in for DevExpress's WinForms controls, built on Windows Forms: ComboBoxEdit on a ComboBox.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors
    Public Class ComboBoxEdit
        Inherits BaseEdit

        Friend ReadOnly Box As ComboBox
        Private _filling As Boolean

        Public Sub New()
            Me.New(New RepositoryItemComboBox())
        End Sub

        Friend Sub New(properties As RepositoryItemComboBox)
            MyBase.New(properties)
            Box = New ComboBox() With {.IntegralHeight = False}
            AddHandler Box.SelectedIndexChanged, Sub(s, e)
                                                     If _filling OrElse ShowingValue Then Return
                                                     SetValueFromUser(Box.SelectedItem)
                                                     Me.Properties.RaiseSelectedIndexChanged(Me, EventArgs.Empty)
                                                 End Sub
            AddHandler Box.TextChanged, Sub(s, e)
                                            If _filling OrElse ShowingValue OrElse Box.DropDownStyle = ComboBoxStyle.DropDownList Then Return
                                            If Box.SelectedIndex < 0 Then SetValueFromUser(Box.Text)
                                        End Sub
            Size = New Size(100, Box.PreferredHeight)
            SetInner(Box, False)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemComboBox
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemComboBox)
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return Box.SelectedIndex
            End Get
            Set(value As Integer)
                EditValue = If(value >= 0 AndAlso value < Properties.Items.Count, Properties.Items(value), Nothing)
            End Set
        End Property

        Public Property SelectedItem As Object
            Get
                Return If(Box.SelectedIndex >= 0, Box.SelectedItem, Nothing)
            End Get
            Set(value As Object)
                EditValue = value
            End Set
        End Property

        Friend Overrides Sub ShowEditValue()
            If Box Is Nothing Then Return
            Dim before = Box.SelectedIndex
            Dim index = IndexOfValue(EditValue)
            Box.SelectedIndex = index
            If index < 0 AndAlso Box.DropDownStyle <> ComboBoxStyle.DropDownList Then Box.Text = If(EditValue Is Nothing, "", Convert.ToString(EditValue))
            If Box.SelectedIndex <> before Then Properties.RaiseSelectedIndexChanged(Me, EventArgs.Empty)
        End Sub

        Private Function IndexOfValue(value As Object) As Integer
            If value Is Nothing Then Return -1
            For i = 0 To Properties.Items.Count - 1
                If Object.Equals(Properties.Items(i), value) Then Return i
            Next
            Dim s = Convert.ToString(value)
            For i = 0 To Properties.Items.Count - 1
                If String.Equals(Convert.ToString(Properties.Items(i)), s, StringComparison.Ordinal) Then Return i
            Next
            Return -1
        End Function

        Friend Overrides Sub ApplyProperties()
            MyBase.ApplyProperties()
            If Box Is Nothing Then Return
            _filling = True
            Try
                ' Both DisableTextEditor and HideTextEditor become a DropDownList, which still
                ' shows the selected item's text; in DevExpress, HideTextEditor hides the text
                ' area and leaves only the editor's buttons.
                Box.DropDownStyle = If(Properties.TextEditStyle = TextEditStyles.Standard, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)
                Box.Items.Clear()
                ' Mono's drop-down list draws no text in a row lower than the item's line (Japanese comes
                ' from a taller fallback font), so the rows are made as tall as the tallest item.
                Dim rowHeight = Box.ItemHeight
                For Each item In Properties.Items
                    Box.Items.Add(item)
                    rowHeight = Math.Max(rowHeight, TextRenderer.MeasureText(Convert.ToString(item), Box.Font).Height)
                Next
                Box.ItemHeight = rowHeight
                ' ReadOnly disables the ComboBox here, so it greys out and cannot take focus; a
                ' read-only DevExpress editor stays enabled and focusable and only refuses
                ' changes.
                Box.Enabled = Not Properties.ReadOnly
                Box.SelectedIndex = IndexOfValue(EditValue)
            Finally
                _filling = False
            End Try
        End Sub
    End Class
End Namespace
