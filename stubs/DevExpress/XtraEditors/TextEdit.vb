' Stand-in for DevExpress's WinForms controls, built on Windows Forms: TextEdit and MemoEdit on a TextBox,
' with the null-value prompt shown over the box while it is empty.
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors
    ''' <summary>
    ''' Wraps a Windows Forms TextBox as a text editor. Each change typed into the box goes to
    ''' SetValueFromUser and raises TextChanged, while ShowEditValue writes the edit value back into
    ''' the box only when the text differs. A gray label lies over the box as the null-value prompt.
    ''' It shows only while the box is empty and unfocused and the prompt is not empty, and it is
    ''' fitted inside the border and any scroll bars. MemoEdit makes the box multiline and applies
    ''' its ScrollBars and WordWrap settings.
    ''' </summary>
    Public Class TextEdit
        Inherits BaseEdit

        Friend ReadOnly Box As TextBox
        Private ReadOnly _prompt As Label

        Public Sub New()
            Me.New(New RepositoryItemTextEdit())
        End Sub

        Friend Sub New(properties As RepositoryItemTextEdit)
            MyBase.New(properties)
            Box = New TextBox() With {.BorderStyle = BorderStyle.FixedSingle}
            _prompt = New Label() With {.AutoSize = False, .ForeColor = SystemColors.GrayText, .UseMnemonic = False, .Visible = False}
            AddHandler _prompt.MouseDown, Sub(s, e) Box.Focus()
            AddHandler Box.TextChanged, Sub(s, e)
                                            SetValueFromUser(Box.Text)
                                            OnTextChanged(EventArgs.Empty)
                                            UpdatePrompt()
                                        End Sub
            AddHandler Box.GotFocus, Sub(s, e) UpdatePrompt()
            AddHandler Box.LostFocus, Sub(s, e) UpdatePrompt()
            Controls.Add(_prompt)
            Size = New Size(100, Box.PreferredHeight)
            SetInner(Box, False)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemTextEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemTextEdit)
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                Return If(Box Is Nothing, MyBase.Text, Box.Text)
            End Get
            Set(value As String)
                If Box Is Nothing Then
                    MyBase.Text = value
                Else
                    EditValue = value
                End If
            End Set
        End Property

        Friend Overrides Sub ShowEditValue()
            If Box Is Nothing Then Return
            Dim s = If(EditValue Is Nothing, "", Convert.ToString(EditValue))
            If Box.Text <> s Then Box.Text = s
            UpdatePrompt()
        End Sub

        Friend Overrides Sub ApplyProperties()
            MyBase.ApplyProperties()
            If Box Is Nothing Then Return
            Box.ReadOnly = Properties.ReadOnly
            If Properties.ReadOnly AndAlso Not Properties.Appearance.Options.UseBackColor Then Box.BackColor = SystemColors.Window
            _prompt.Text = Properties.NullValuePrompt
            _prompt.Font = Box.Font
            _prompt.BackColor = Box.BackColor
            UpdatePrompt()
        End Sub

        Private Sub UpdatePrompt()
            If _prompt Is Nothing Then Return
            Dim show = Box.TextLength = 0 AndAlso Not Box.Focused AndAlso Properties.NullValuePrompt.Length > 0
            If show Then
                ' The prompt stays clear of the box's scroll bars and fills the box inside its border: Mono's Label
                ' draws no line of Japanese text that it cannot show whole.
                Dim bars = If(IsMultiline, Box.ScrollBars, ScrollBars.None)
                Dim right = If(bars = ScrollBars.Vertical OrElse bars = ScrollBars.Both, SystemInformation.VerticalScrollBarWidth, 0)
                Dim bottom = If(bars = ScrollBars.Horizontal OrElse bars = ScrollBars.Both, SystemInformation.HorizontalScrollBarHeight, 0)
                _prompt.Bounds = New Rectangle(Box.Left + 3, Box.Top + 1, Math.Max(0, Box.Width - 6 - right), Math.Max(0, Box.Height - 2 - bottom))
                _prompt.BringToFront()
            End If
            _prompt.Visible = show
        End Sub

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            UpdatePrompt()
        End Sub

        Public Property SelectionLength As Integer
            Get
                Return Box.SelectionLength
            End Get
            Set(value As Integer)
                Box.SelectionLength = value
            End Set
        End Property

        Public Property SelectedText As String
            Get
                Return Box.SelectedText
            End Get
            Set(value As String)
                Box.SelectedText = value
            End Set
        End Property

        Public Sub SelectAll()
            ' Mono's TextBox.SelectAll selects nothing once the user has typed into the box.
            Box.Select(0, Box.TextLength)
        End Sub
    End Class

    Public Class MemoEdit
        Inherits TextEdit

        Public Sub New()
            Me.New(New RepositoryItemMemoEdit())
        End Sub

        Friend Sub New(properties As RepositoryItemMemoEdit)
            MyBase.New(properties)
            Box.Multiline = True
            Box.AcceptsReturn = True
            Box.AcceptsTab = False
            ApplyProperties()
            Size = New Size(100, 96)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemMemoEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemMemoEdit)
            End Get
        End Property

        Friend Overrides ReadOnly Property IsMultiline As Boolean
            Get
                Return True
            End Get
        End Property

        Friend Overrides Sub ApplyProperties()
            MyBase.ApplyProperties()
            If Box Is Nothing OrElse Not Box.Multiline Then Return
            Box.ScrollBars = Properties.ScrollBars
            Box.WordWrap = Properties.WordWrap
        End Sub
    End Class
End Namespace
