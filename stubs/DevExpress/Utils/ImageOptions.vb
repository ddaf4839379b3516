' Stand-in for DevExpress's WinForms controls, built on Windows Forms: the image shown by a button or item,
' an SVG image drawn at SvgImageSize.
Imports DevExpress.Utils.Svg

Namespace DevExpress.Utils
    Public Class ImageOptions
        Private _svgImage As SvgImage
        Private _svgImageSize As Size = Size.Empty
        Private _colorization As SvgImageColorizationMode
        Private _rendered As Image

        ''' <summary>Raised whenever the image changes, so the owner can refresh what it shows.</summary>
        Friend Event Changed As EventHandler

        Protected Sub OnChanged()
            _rendered = Nothing
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Property SvgImage As SvgImage
            Get
                Return _svgImage
            End Get
            Set(value As SvgImage)
                _svgImage = value : OnChanged()
            End Set
        End Property

        Public Property SvgImageSize As Size
            Get
                Return _svgImageSize
            End Get
            Set(value As Size)
                _svgImageSize = value : OnChanged()
            End Set
        End Property

        Public Property SvgImageColorizationMode As SvgImageColorizationMode
            Get
                Return _colorization
            End Get
            Set(value As SvgImageColorizationMode)
                _colorization = value : OnChanged()
            End Set
        End Property

        Public ReadOnly Property HasSvgImage As Boolean
            Get
                Return _svgImage IsNot Nothing
            End Get
        End Property

        ''' <summary>The image to draw: the SVG drawn at SvgImageSize (16 x 16 when unset), else Nothing.</summary>
        Friend Function GetImage() As Image
            If _svgImage Is Nothing Then Return Nothing
            If _rendered Is Nothing Then
                Dim sz = If(_svgImageSize.Width > 0 AndAlso _svgImageSize.Height > 0, _svgImageSize, New Size(16, 16))
                _rendered = _svgImage.Render(sz)
            End If
            Return _rendered
        End Function
    End Class
End Namespace
