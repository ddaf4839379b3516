' Stand-in for DevExpress's WinForms controls, built on Windows Forms: shows the tool tips (title and text)
' of the controls and bar items that use it, through a Windows Forms ToolTip.
Namespace DevExpress.Utils
    Public Class ToolTipController
        Inherits Component

        Private ReadOnly _tip As New ToolTip()
        Private ReadOnly _titles As New Dictionary(Of Control, String)()
        Private Shared _default As ToolTipController
        Private _boldFallback As Font

        ''' <summary>
        ''' This constructor is private in this stub, so a controller can only be made outside the
        ''' class through the container overload, unlike DevExpress, whose parameterless constructor
        ''' is public.
        ''' </summary>
        Private Sub New()
            _tip.ShowAlways = True
            _tip.OwnerDraw = True
            AddHandler _tip.Popup, AddressOf Tip_Popup
            AddHandler _tip.Draw, AddressOf Tip_Draw
            InitialDelay = 500
            AutoPopDelay = 5000
            ReshowDelay = 100
            Appearance = New AppearanceObject()
            AppearanceTitle = New AppearanceObject()
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        ''' <summary>Shows a control's tool tip through the controller, or through the one used by controls that
        ''' were given none; empty text removes it.</summary>
        Friend Shared Sub Show(controller As ToolTipController, control As Control, text As String, Optional title As String = Nothing)
            If controller Is Nothing Then
                If _default Is Nothing Then _default = New ToolTipController()
                controller = _default
            End If
            controller.SetToolTip(control, text, title)
        End Sub

        Public ReadOnly Property Appearance As AppearanceObject
        Public ReadOnly Property AppearanceTitle As AppearanceObject

        Public Property InitialDelay As Integer
            Get
                Return _tip.InitialDelay
            End Get
            Set(value As Integer)
                _tip.InitialDelay = value
            End Set
        End Property

        Public Property AutoPopDelay As Integer
            Get
                Return _tip.AutoPopDelay
            End Get
            Set(value As Integer)
                _tip.AutoPopDelay = value
            End Set
        End Property

        Public Property ReshowDelay As Integer
            Get
                Return _tip.ReshowDelay
            End Get
            Set(value As Integer)
                _tip.ReshowDelay = value
            End Set
        End Property

        ''' <summary>Kept for the designer to set; the tip is drawn as a plain rectangle, without rounded corners or a beak.</summary>
        Public Property Rounded As Boolean
        Public Property ShowBeak As Boolean
        ''' <summary>
        ''' ToolTipType is stored but never read here, unlike DevExpress, where it chooses between
        ''' regular and super tips.
        ''' </summary>
        Public Property ToolTipType As ToolTipType

        ''' <summary>Shows text (with an optional bold title) when the pointer rests on the control; empty text removes it.</summary>
        Private Sub SetToolTip(control As Control, text As String, title As String)
            If control Is Nothing Then Return
            If String.IsNullOrEmpty(title) Then _titles.Remove(control) Else _titles(control) = title
            _tip.SetToolTip(control, If(text, ""))
        End Sub

        Private Const MaxTextWidth As Integer = 360
        Private Const Pad As Integer = 6

        Private Function TitleOf(control As Control) As String
            Dim title As String = Nothing
            Return If(control IsNot Nothing AndAlso _titles.TryGetValue(control, title), title, "")
        End Function

        Private Function TextFont() As Font
            Return Appearance.GetFont(Control.DefaultFont)
        End Function

        Private Function TitleFont() As Font
            If AppearanceTitle.Options.UseFont Then Return AppearanceTitle.Font
            If _boldFallback Is Nothing OrElse Not _boldFallback.FontFamily.Equals(TextFont().FontFamily) Then _boldFallback = New Font(TextFont(), FontStyle.Bold)
            Return _boldFallback
        End Function

        ''' <summary>Sizes the tip for its bold title line and its text wrapped at a readable width.</summary>
        Private Sub Tip_Popup(sender As Object, e As PopupEventArgs)
            Dim text = _tip.GetToolTip(e.AssociatedControl)
            Dim title = TitleOf(e.AssociatedControl)
            Dim flags = TextFormatFlags.WordBreak Or TextFormatFlags.NoPrefix
            Dim textSize = TextRenderer.MeasureText(text, TextFont(), New Size(MaxTextWidth, Integer.MaxValue), flags)
            Dim titleSize = If(title.Length > 0, TextRenderer.MeasureText(title, TitleFont(), New Size(MaxTextWidth, Integer.MaxValue), flags), Size.Empty)
            Dim gap = If(title.Length > 0, 4, 0)
            e.ToolTipSize = New Size(Math.Max(textSize.Width, titleSize.Width) + Pad * 2, titleSize.Height + gap + textSize.Height + Pad * 2)
        End Sub

        Private Sub Tip_Draw(sender As Object, e As DrawToolTipEventArgs)
            Dim back = Appearance.GetBackColor(SystemColors.Info)
            Dim fore = Appearance.GetForeColor(SystemColors.InfoText)
            Using b As New SolidBrush(back)
                e.Graphics.FillRectangle(b, e.Bounds)
            End Using
            ControlPaint.DrawBorder(e.Graphics, e.Bounds, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            Dim flags = TextFormatFlags.WordBreak Or TextFormatFlags.NoPrefix
            Dim y = e.Bounds.Top + Pad
            Dim title = TitleOf(e.AssociatedControl)
            If title.Length > 0 Then
                Dim titleSize = TextRenderer.MeasureText(title, TitleFont(), New Size(MaxTextWidth, Integer.MaxValue), flags)
                TextRenderer.DrawText(e.Graphics, title, TitleFont(), New Rectangle(e.Bounds.Left + Pad, y, e.Bounds.Width - Pad * 2, titleSize.Height), AppearanceTitle.GetForeColor(fore), flags)
                y += titleSize.Height + 4
            End If
            TextRenderer.DrawText(e.Graphics, e.ToolTipText, TextFont(), New Rectangle(e.Bounds.Left + Pad, y, e.Bounds.Width - Pad * 2, e.Bounds.Bottom - y - Pad + 2), fore, flags)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
