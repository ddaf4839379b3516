' Stand-in for DevExpress's WinForms controls, built on Windows Forms: LabelControl, a label that draws its
' text with its Appearance (font, colour, alignment, wrapping, trimming), optionally with formatting tags,
' sizes itself as AutoSizeMode says and shows its tool tip through a ToolTipController.
Imports DevExpress.Utils

Namespace DevExpress.XtraEditors
    Public Enum LabelAutoSizeMode
        [Default]
        None
        Horizontal
        Vertical
    End Enum

    Public Class LabelControl
        Inherits Control

        Private _autoSizeMode As LabelAutoSizeMode = LabelAutoSizeMode.Default
        Private _allowHtml As Boolean
        Private _toolTip As String = ""
        Private _toolTipTitle As String = ""
        Private _toolTipController As ToolTipController
        Private _pieces As List(Of FormattedText.Piece)
        Private _textSize As Size

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or
                     ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            SetStyle(ControlStyles.Selectable, False)
            TabStop = False
            BackColor = Color.Transparent
            AddHandler Appearance.Changed, Sub(s, e) TextLayoutChanged()
            MyBase.AutoSize = True
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject()

        ''' <summary>Horizontal (the default): the label takes the size of its text on one line per paragraph;
        ''' Vertical: the width is kept and the text wraps, the height following it; None: the size is kept.</summary>
        Public Property AutoSizeMode As LabelAutoSizeMode
            Get
                Return _autoSizeMode
            End Get
            Set(value As LabelAutoSizeMode)
                _autoSizeMode = value
                MyBase.AutoSize = value <> LabelAutoSizeMode.None
                TextLayoutChanged()
            End Set
        End Property

        ''' <summary>When on, &lt;b&gt;, &lt;color=#RRGGBB&gt; and the other tags format the text instead of being shown.</summary>
        Public Property AllowHtmlString As Boolean
            Get
                Return _allowHtml
            End Get
            Set(value As Boolean)
                _allowHtml = value
                TextLayoutChanged()
            End Set
        End Property

        Public Property ToolTip As String
            Get
                Return _toolTip
            End Get
            Set(value As String)
                _toolTip = If(value, "")
                UpdateToolTip()
            End Set
        End Property

        Public Property ToolTipTitle As String
            Get
                Return _toolTipTitle
            End Get
            Set(value As String)
                _toolTipTitle = If(value, "")
                UpdateToolTip()
            End Set
        End Property

        Public Property ToolTipController As ToolTipController
            Get
                Return _toolTipController
            End Get
            Set(value As ToolTipController)
                If _toolTipController IsNot value Then ToolTipController.Show(_toolTipController, Me, Nothing)
                _toolTipController = value
                UpdateToolTip()
            End Set
        End Property

        Private Sub UpdateToolTip()
            ToolTipController.Show(_toolTipController, Me, _toolTip, _toolTipTitle)
        End Sub

        Friend ReadOnly Property TextFont As Font
            Get
                Return Appearance.GetFont(Font)
            End Get
        End Property

        Private ReadOnly Property Wraps As Boolean
            Get
                Return Appearance.GetWrap(_autoSizeMode = LabelAutoSizeMode.Vertical)
            End Get
        End Property

        Private Shared ReadOnly LinkColor As Color = Color.FromArgb(0, 102, 204)

        Private Function LayOutText(g As Graphics, width As Integer, ByRef size As Size) As List(Of FormattedText.Piece)
            ' Every trimming mode other than None and Default cuts between characters and adds an
            ' ellipsis, so Character and Word (no ellipsis in DevExpress) and EllipsisWord and
            ' EllipsisPath (cut at word or path boundaries there) all look like EllipsisCharacter.
            Dim trim = Appearance.Options.UseTextOptions AndAlso Appearance.TextOptions.Trimming <> Trimming.None AndAlso Appearance.TextOptions.Trimming <> Trimming.Default
            Return FormattedText.Layout(g, Text, _allowHtml, TextFont, width, Wraps, trim, Appearance.GetHAlignment(), size)
        End Function

        Private Function Measure(width As Integer) As Size
            Dim size As Size
            Using bmp As New Bitmap(1, 1), g = Graphics.FromImage(bmp)
                LayOutText(g, width, size)
            End Using
            Return size
        End Function

        Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
            Select Case _autoSizeMode
                Case LabelAutoSizeMode.None
                    Return Size
                Case LabelAutoSizeMode.Vertical
                    Dim width = If(proposedSize.Width > Margin.Horizontal AndAlso proposedSize.Width < Integer.MaxValue \ 2, proposedSize.Width - Margin.Horizontal, Me.Width)
                    Dim textSize = Measure(Math.Max(1, width - Padding.Horizontal))
                    Return New Size(width, textSize.Height + Padding.Vertical)
                Case Else
                    Dim textSize = Measure(0)
                    Return New Size(textSize.Width + Padding.Horizontal, textSize.Height + Padding.Vertical)
            End Select
        End Function

        ''' <summary>Re-lays the text out and resizes the label as AutoSizeMode says.</summary>
        Private Sub TextLayoutChanged()
            _pieces = Nothing
            If _autoSizeMode <> LabelAutoSizeMode.None AndAlso Not IsDisposed Then
                Dim pref = GetPreferredSize(Size.Empty)
                If _autoSizeMode = LabelAutoSizeMode.Vertical Then
                    If Dock = DockStyle.None OrElse Dock = DockStyle.Top OrElse Dock = DockStyle.Bottom Then Height = pref.Height
                ElseIf Dock = DockStyle.None Then
                    Size = pref
                End If
                If Parent IsNot Nothing Then Parent.PerformLayout(Me, "Bounds")
            End If
            Invalidate()
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            TextLayoutChanged()
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            TextLayoutChanged()
        End Sub

        Protected Overrides Sub OnPaddingChanged(e As EventArgs)
            MyBase.OnPaddingChanged(e)
            TextLayoutChanged()
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            _pieces = Nothing
            If _autoSizeMode = LabelAutoSizeMode.Vertical AndAlso (Dock = DockStyle.None OrElse Dock = DockStyle.Top OrElse Dock = DockStyle.Bottom) Then
                Dim h = GetPreferredSize(Size.Empty).Height
                If h <> Height Then Height = h
            End If
        End Sub

        Friend ReadOnly Property Pieces(g As Graphics) As List(Of FormattedText.Piece)
            Get
                If _pieces Is Nothing Then _pieces = LayOutText(g, Math.Max(1, ClientSize.Width - Padding.Horizontal), _textSize)
                Return _pieces
            End Get
        End Property

        ''' <summary>Where the laid-out text starts inside the label (padding and vertical alignment).</summary>
        Friend Function TextOrigin() As Point
            Dim room = ClientSize.Height - Padding.Vertical
            Dim y = Padding.Top
            Select Case Appearance.GetVAlignment(VertAlignment.Top)
                Case VertAlignment.Center : y += Math.Max(0, (room - _textSize.Height) \ 2)
                Case VertAlignment.Bottom : y += Math.Max(0, room - _textSize.Height)
            End Select
            Return New Point(Padding.Left, y)
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim back = Appearance.GetBackColor(Color.Empty)
            If Not back.IsEmpty Then
                Using b As New SolidBrush(back)
                    e.Graphics.FillRectangle(b, ClientRectangle)
                End Using
            End If
            Dim pieces = Me.Pieces(e.Graphics)
            Dim fore = If(Enabled, Appearance.GetForeColor(ForeColor), SystemColors.GrayText)
            e.Graphics.SetClip(New Rectangle(Padding.Left, Padding.Top, ClientSize.Width - Padding.Horizontal, ClientSize.Height - Padding.Vertical))
            FormattedText.Draw(e.Graphics, pieces, TextOrigin(), fore, LinkColor)
            e.Graphics.ResetClip()
            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then ToolTipController.Show(_toolTipController, Me, Nothing)
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>
    ''' These arguments carry nothing, while DevExpress's HyperlinkClickEventArgs reports the
    ''' clicked link through Link and Text, so a handler here cannot tell which link was clicked.
    ''' </summary>
    Public Class HyperlinkClickEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>A label whose &lt;href=url&gt;text&lt;/href&gt; runs are drawn as links and raise HyperlinkClick when clicked.</summary>
    Public Class HyperlinkLabelControl
        Inherits LabelControl

        Public Event HyperlinkClick As EventHandler(Of HyperlinkClickEventArgs)

        Private Function LinkAt(location As Point) As String
            Dim origin = TextOrigin()
            Using bmp As New Bitmap(1, 1), g = Graphics.FromImage(bmp)
                For Each p In Pieces(g)
                    If p.Href IsNot Nothing AndAlso RectangleF.Inflate(p.Bounds, 0, 1).Contains(location.X - origin.X, location.Y - origin.Y) Then Return p.Href
                Next
            End Using
            Return Nothing
        End Function

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Cursor = If(LinkAt(e.Location) IsNot Nothing, Cursors.Hand, Cursors.Default)
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Button = MouseButtons.Left AndAlso LinkAt(e.Location) IsNot Nothing Then RaiseEvent HyperlinkClick(Me, New HyperlinkClickEventArgs())
        End Sub
    End Class
End Namespace
