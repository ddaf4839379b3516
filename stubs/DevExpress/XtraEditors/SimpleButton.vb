' Stand-in for DevExpress's WinForms controls, built on Windows Forms: SimpleButton on Button, with its
' Appearance, an SVG or bitmap image beside the caption, and a tool tip shown through a ToolTipController.
Imports DevExpress.Utils

Namespace DevExpress.XtraEditors
    ''' <summary>
    ''' Only two of DevExpress's values are defined here; others, such as RightCenter and TopCenter,
    ''' are absent.
    ''' </summary>
    Public Enum ImageAlignToText
        [Default]
        LeftCenter
    End Enum

    Public Class SimpleButtonImageOptions
        Inherits ImageOptions

        Private _alignment As ImageAlignToText
        Private _indent As Integer = 4

        ''' <summary>Where the image stands beside the caption.</summary>
        Public Property ImageToTextAlignment As ImageAlignToText
            Get
                Return _alignment
            End Get
            Set(value As ImageAlignToText)
                _alignment = value : OnChanged()
            End Set
        End Property

        ''' <summary>The gap in pixels between the image and the caption.</summary>
        Public Property ImageToTextIndent As Integer
            Get
                Return _indent
            End Get
            Set(value As Integer)
                _indent = value : OnChanged()
            End Set
        End Property
    End Class

    Public Class SimpleButton
        Inherits Button

        Private _toolTip As String = ""
        Private _toolTipTitle As String = ""
        Private _toolTipController As ToolTipController

        Public Sub New()
            UseMnemonic = False
            AddHandler Appearance.Changed, Sub(s, e) ApplyAppearance()
            AddHandler ImageOptions.Changed, Sub(s, e) ApplyImage()
        End Sub

        Public Shadows ReadOnly Property Appearance As New AppearanceObject()
        Public ReadOnly Property ImageOptions As New SimpleButtonImageOptions()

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

        Private Sub ApplyAppearance()
            If Appearance.Options.UseFont Then Font = Appearance.Font
            If Appearance.Options.UseForeColor Then ForeColor = Appearance.ForeColor
            If Appearance.Options.UseBackColor Then BackColor = Appearance.BackColor
        End Sub

        ''' <summary>The caption is drawn by Button itself, the image beside it with the indent as the gap.</summary>
        Private Sub ApplyImage()
            Image = ImageOptions.GetImage()
            ' ImageToTextAlignment is not read, so the image always goes before the caption;
            ' DevExpress places it as that setting says.
            TextImageRelation = If(Image Is Nothing, TextImageRelation.Overlay, TextImageRelation.ImageBeforeText)
            Padding = If(Image Is Nothing, Padding.Empty, New Padding(0, 0, ImageOptions.ImageToTextIndent, 0))
        End Sub

        ''' <summary>The smallest size that shows the caption and image whole.</summary>
        Public Function CalcBestSize() As Size
            Dim textSize = TextRenderer.MeasureText(If(Text, ""), Font, New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine)
            Dim img = ImageOptions.GetImage()
            Dim width = textSize.Width + 12
            Dim height = textSize.Height + 8
            If img IsNot Nothing Then
                width += img.Width + ImageOptions.ImageToTextIndent
                height = Math.Max(height, img.Height + 8)
            End If
            Return New Size(width, height)
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then ToolTipController.Show(_toolTipController, Me, Nothing)
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
