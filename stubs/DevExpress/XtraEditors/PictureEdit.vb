' Stand-in for DevExpress's WinForms controls, built on Windows Forms: PictureEdit drawing a bitmap or an
' SVG image, sized as SizeMode says.
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors
    Public Class PictureEdit
        Inherits BaseEdit

        Private _svgImage As SvgImage
        Private _rendered As Image

        Public Sub New()
            Me.New(New RepositoryItemPictureEdit())
        End Sub

        Friend Sub New(properties As RepositoryItemPictureEdit)
            MyBase.New(properties)
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            Size = New Size(100, 96)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemPictureEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemPictureEdit)
            End Get
        End Property

        Public Property SvgImage As SvgImage
            Get
                Return _svgImage
            End Get
            Set(value As SvgImage)
                _svgImage = value
                _rendered = Nothing
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' This is only stored here: OnPaint draws the SVG in its own colors, while DevExpress
        ''' colors SVG images as this mode says.
        ''' </summary>
        Public Property SvgImageColorizationMode As SvgImageColorizationMode

        Friend Overrides Sub ShowEditValue()
            Invalidate()
        End Sub

        Friend Overrides Sub ApplyProperties()
            If Properties.Appearance.Options.UseBackColor Then BackColor = Properties.Appearance.BackColor
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            _rendered = Nothing
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            Dim area = ClientRectangle
            If Properties.BorderStyle <> BorderStyles.NoBorder Then
                ControlPaint.DrawBorder(g, area, SystemColors.ControlDark, ButtonBorderStyle.Solid)
                area.Inflate(-1, -1)
            End If
            Dim img = TryCast(EditValue, Image)
            If img Is Nothing AndAlso _svgImage IsNot Nothing Then
                If _rendered Is Nothing Then
                    Dim side = Math.Max(1, Math.Min(area.Width, area.Height))
                    _rendered = _svgImage.Render(New Size(side, side))
                End If
                img = _rendered
            End If
            If img Is Nothing Then Return
            Dim dest As Rectangle
            ' Only Zoom scales here. Stretch, Squeeze and the other modes draw the image at its
            ' own size from the top-left corner, while DevExpress stretches or shrinks it as the
            ' mode says.
            Select Case Properties.SizeMode
                Case PictureSizeMode.Zoom
                    Dim scale = Math.Min(area.Width / CDbl(img.Width), area.Height / CDbl(img.Height))
                    Dim w = CInt(img.Width * scale), h = CInt(img.Height * scale)
                    dest = New Rectangle(area.X + (area.Width - w) \ 2, area.Y + (area.Height - h) \ 2, w, h)
                Case Else
                    dest = New Rectangle(area.Location, img.Size)
            End Select
            g.DrawImage(img, dest)
        End Sub
    End Class
End Namespace
