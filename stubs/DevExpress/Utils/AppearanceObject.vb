' Stand-in for DevExpress's WinForms controls, built on Windows Forms: appearance settings (font, colours,
' text layout) that the controls apply when they paint.
Namespace DevExpress.Utils
    ''' <summary>
    ''' Keeps only font, fore colour, back colour and text options. DevExpress's AppearanceObject
    ''' also carries BorderColor, BackColor2 and a gradient mode, which this stub lacks.
    ''' </summary>
    Public Class AppearanceObject
        Private _font As Font
        Private _foreColor As Color = Color.Empty
        Private _backColor As Color = Color.Empty

        Public Sub New()
            Options = New AppearanceOptions(Me)
            TextOptions = New TextOptions(Me)
        End Sub

        ''' <summary>Raised whenever a setting changes, so the owning control can repaint or re-layout.</summary>
        Friend Event Changed As EventHandler

        Friend Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public ReadOnly Property Options As AppearanceOptions
        Public ReadOnly Property TextOptions As TextOptions

        ''' <summary>Setting the font also turns Options.UseFont on.</summary>
        Public Property Font As Font
            Get
                Return If(_font, Control.DefaultFont)
            End Get
            Set(value As Font)
                _font = value
                Options.SetUse(AppearanceOptions.UseKind.Font, value IsNot Nothing)
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set(value As Color)
                _foreColor = value
                Options.SetUse(AppearanceOptions.UseKind.ForeColor, Not value.IsEmpty)
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value
                Options.SetUse(AppearanceOptions.UseKind.BackColor, Not value.IsEmpty)
            End Set
        End Property

        Friend Function GetFont(fallback As Font) As Font
            Return If(Options.UseFont AndAlso _font IsNot Nothing, _font, fallback)
        End Function

        Friend Function GetForeColor(fallback As Color) As Color
            Return If(Options.UseForeColor AndAlso Not _foreColor.IsEmpty, _foreColor, fallback)
        End Function

        Friend Function GetBackColor(fallback As Color) As Color
            Return If(Options.UseBackColor AndAlso Not _backColor.IsEmpty, _backColor, fallback)
        End Function

        ''' <summary>Horizontal alignment in effect (Near unless UseTextOptions is on and another is set).</summary>
        Friend Function GetHAlignment(Optional fallback As HorzAlignment = HorzAlignment.Near) As HorzAlignment
            If Options.UseTextOptions AndAlso TextOptions.HAlignment <> HorzAlignment.Default Then Return TextOptions.HAlignment
            Return fallback
        End Function

        Friend Function GetVAlignment(Optional fallback As VertAlignment = VertAlignment.Center) As VertAlignment
            If Options.UseTextOptions AndAlso TextOptions.VAlignment <> VertAlignment.Default Then Return TextOptions.VAlignment
            Return fallback
        End Function

        Friend Function GetContentAlignment(Optional hFallback As HorzAlignment = HorzAlignment.Near,
                                            Optional vFallback As VertAlignment = VertAlignment.Center) As ContentAlignment
            Dim h = GetHAlignment(hFallback)
            Dim v = GetVAlignment(vFallback)
            Dim col = If(h = HorzAlignment.Far, 2, If(h = HorzAlignment.Center, 1, 0))
            Select Case v
                Case VertAlignment.Top
                    Return {ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight}(col)
                Case VertAlignment.Bottom
                    Return {ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight}(col)
                Case Else
                    Return {ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight}(col)
            End Select
        End Function

        ''' <summary>TextRenderer flags for the alignment, wrapping and trimming in effect.</summary>
        Friend Function GetTextFormatFlags(Optional hFallback As HorzAlignment = HorzAlignment.Near,
                                           Optional vFallback As VertAlignment = VertAlignment.Center,
                                           Optional wrapByDefault As Boolean = False) As TextFormatFlags
            Dim flags = TextFormatFlags.NoPrefix
            Select Case GetHAlignment(hFallback)
                Case HorzAlignment.Center : flags = flags Or TextFormatFlags.HorizontalCenter
                Case HorzAlignment.Far : flags = flags Or TextFormatFlags.Right
                Case Else : flags = flags Or TextFormatFlags.Left
            End Select
            Select Case GetVAlignment(vFallback)
                Case VertAlignment.Top : flags = flags Or TextFormatFlags.Top
                Case VertAlignment.Bottom : flags = flags Or TextFormatFlags.Bottom
                Case Else : flags = flags Or TextFormatFlags.VerticalCenter
            End Select
            If GetWrap(wrapByDefault) Then
                flags = flags Or TextFormatFlags.WordBreak
            Else
                flags = flags Or TextFormatFlags.SingleLine
            End If
            If Options.UseTextOptions Then
                If TextOptions.Trimming = Trimming.EllipsisCharacter Then flags = flags Or TextFormatFlags.EndEllipsis
            End If
            Return flags
        End Function

        Friend Function GetWrap(Optional wrapByDefault As Boolean = False) As Boolean
            If Options.UseTextOptions AndAlso TextOptions.WordWrap <> WordWrap.Default Then Return TextOptions.WordWrap = WordWrap.Wrap
            Return wrapByDefault
        End Function
    End Class

    ''' <summary>
    ''' Only four Use flags exist here, stored in _use and indexed by UseKind. DevExpress's
    ''' AppearanceOptions also has others, such as UseBorderColor and UseImage, which this stub
    ''' lacks.
    ''' </summary>
    Public Class AppearanceOptions
        Friend Enum UseKind
            Font
            ForeColor
            BackColor
            TextOptions
        End Enum

        Private ReadOnly _owner As AppearanceObject
        Private ReadOnly _use(3) As Boolean

        Friend Sub New(owner As AppearanceObject)
            _owner = owner
        End Sub

        Friend Sub SetUse(kind As UseKind, value As Boolean)
            _use(kind) = value
            _owner.OnChanged()
        End Sub

        Public Property UseFont As Boolean
            Get
                Return _use(UseKind.Font)
            End Get
            Set(value As Boolean)
                SetUse(UseKind.Font, value)
            End Set
        End Property

        Public Property UseForeColor As Boolean
            Get
                Return _use(UseKind.ForeColor)
            End Get
            Set(value As Boolean)
                SetUse(UseKind.ForeColor, value)
            End Set
        End Property

        Public Property UseBackColor As Boolean
            Get
                Return _use(UseKind.BackColor)
            End Get
            Set(value As Boolean)
                SetUse(UseKind.BackColor, value)
            End Set
        End Property

        Public Property UseTextOptions As Boolean
            Get
                Return _use(UseKind.TextOptions)
            End Get
            Set(value As Boolean)
                SetUse(UseKind.TextOptions, value)
            End Set
        End Property
    End Class

    Public Class TextOptions
        Private ReadOnly _owner As AppearanceObject
        Private _h As HorzAlignment
        Private _v As VertAlignment
        Private _wrap As WordWrap
        Private _trimming As Trimming

        Friend Sub New(owner As AppearanceObject)
            _owner = owner
        End Sub

        Public Property HAlignment As HorzAlignment
            Get
                Return _h
            End Get
            Set(value As HorzAlignment)
                _h = value : _owner.OnChanged()
            End Set
        End Property

        Public Property VAlignment As VertAlignment
            Get
                Return _v
            End Get
            Set(value As VertAlignment)
                _v = value : _owner.OnChanged()
            End Set
        End Property

        Public Property WordWrap As WordWrap
            Get
                Return _wrap
            End Get
            Set(value As WordWrap)
                _wrap = value : _owner.OnChanged()
            End Set
        End Property

        Public Property Trimming As Trimming
            Get
                Return _trimming
            End Get
            Set(value As Trimming)
                _trimming = value : _owner.OnChanged()
            End Set
        End Property
    End Class

    ''' <summary>How a cell value is turned into text (a numeric FormatString such as "N0").</summary>
    Public Class FormatInfo
        Public Property FormatType As FormatType = FormatType.None
        Public Property FormatString As String = ""

        Friend Function Format(value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            If FormatType <> FormatType.None AndAlso Not String.IsNullOrEmpty(FormatString) AndAlso TypeOf value Is IFormattable Then
                If FormatString.Contains("{") Then Return String.Format(FormatString, value)
                Return DirectCast(value, IFormattable).ToString(FormatString, Globalization.CultureInfo.CurrentCulture)
            End If
            Return Convert.ToString(value, Globalization.CultureInfo.CurrentCulture)
        End Function
    End Class
End Namespace
