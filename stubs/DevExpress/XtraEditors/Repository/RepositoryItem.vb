' Stand-in for DevExpress's WinForms controls, built on Windows Forms: repository items, the settings an
' editor is built from (an editor's Properties, or an in-place editor in a bar).
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.Repository
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Private _readOnly As Boolean

        Public Sub New()
            AddHandler Appearance.Changed, Sub(s, e) OnPropertiesChanged()
        End Sub

        Public Property Name As String = ""
        Public ReadOnly Property Appearance As New AppearanceObject()

        Public Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
            Set(value As Boolean)
                _readOnly = value : OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>Raised with the editor as sender whenever an editor built from this item changes its value.</summary>
        Public Event EditValueChanged As EventHandler

        ''' <summary>Raised when a setting changes, so the editors built from this item show it.</summary>
        Friend Event PropertiesChanged As EventHandler

        Protected Sub OnPropertiesChanged()
            RaiseEvent PropertiesChanged(Me, EventArgs.Empty)
        End Sub

        Friend Sub RaiseEditValueChanged(editor As BaseEdit, e As EventArgs)
            RaiseEvent EditValueChanged(editor, e)
        End Sub

        ''' <summary>A new editor control that uses this item as its Properties.</summary>
        Friend Overridable Function CreateEditor() As BaseEdit
            Return New BaseEdit(Me)
        End Function

        ''' <summary>
        ''' This body is empty, so each setting changed between BeginInit and EndInit raises
        ''' PropertiesChanged at once, and EndInit raises it once more; DevExpress holds those
        ''' updates until EndInit.
        ''' </summary>
        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Private Sub EndInit() Implements ISupportInitialize.EndInit
            OnPropertiesChanged()
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        Private _prompt As String = ""
        Private _promptForEmpty As Boolean

        Public Property NullValuePrompt As String
            Get
                Return _prompt
            End Get
            Set(value As String)
                _prompt = If(value, "") : OnPropertiesChanged()
            End Set
        End Property

        Public Property NullValuePromptShowForEmptyValue As Boolean
            Get
                Return _promptForEmpty
            End Get
            Set(value As Boolean)
                _promptForEmpty = value : OnPropertiesChanged()
            End Set
        End Property

        Friend Overrides Function CreateEditor() As BaseEdit
            Return New TextEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemMemoEdit
        Inherits RepositoryItemTextEdit

        Private _scrollBars As ScrollBars = ScrollBars.None
        Private _wordWrap As Boolean = True

        Public Property ScrollBars As ScrollBars
            Get
                Return _scrollBars
            End Get
            Set(value As ScrollBars)
                _scrollBars = value : OnPropertiesChanged()
            End Set
        End Property

        Public Property WordWrap As Boolean
            Get
                Return _wordWrap
            End Get
            Set(value As Boolean)
                _wordWrap = value : OnPropertiesChanged()
            End Set
        End Property

        Friend Overrides Function CreateEditor() As BaseEdit
            Return New MemoEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Private _caption As String = ""
        Private _autoWidth As Boolean
        Private _glyphAlignment As HorzAlignment = HorzAlignment.Near

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "") : OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>When on, the editor sizes its width to the check box and caption.</summary>
        Public Property AutoWidth As Boolean
            Get
                Return _autoWidth
            End Get
            Set(value As Boolean)
                _autoWidth = value : OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>Where the check box stands: Near (left of the caption), Far (right of it) or Center.</summary>
        Public Property GlyphAlignment As HorzAlignment
            Get
                Return _glyphAlignment
            End Get
            Set(value As HorzAlignment)
                _glyphAlignment = value : OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>Raised with the CheckEdit as sender when its check state changes.</summary>
        Public Event CheckedChanged As EventHandler

        Friend Sub RaiseCheckedChanged(editor As CheckEdit, e As EventArgs)
            RaiseEvent CheckedChanged(editor, e)
        End Sub

        Friend Overrides Function CreateEditor() As BaseEdit
            Return New CheckEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItem

        Private _style As TextEditStyles = TextEditStyles.Standard

        Public Sub New()
            Items.Changed = AddressOf OnPropertiesChanged
        End Sub

        Public ReadOnly Property Items As New ComboBoxItemCollection()
        Public ReadOnly Property Buttons As New EditorButtonCollection()

        ''' <summary>Standard lets the user type; DisableTextEditor and HideTextEditor allow only a pick from Items.</summary>
        Public Property TextEditStyle As TextEditStyles
            Get
                Return _style
            End Get
            Set(value As TextEditStyles)
                _style = value : OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>Raised with the ComboBoxEdit as sender when its selected index changes.</summary>
        Public Event SelectedIndexChanged As EventHandler

        Friend Sub RaiseSelectedIndexChanged(editor As ComboBoxEdit, e As EventArgs)
            RaiseEvent SelectedIndexChanged(editor, e)
        End Sub

        Friend Overrides Function CreateEditor() As BaseEdit
            Return New ComboBoxEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem

        Private _minimum As Integer
        Private _maximum As Integer = 100
        Private _percentView As Boolean = True
        Private _showTitle As Boolean

        Public Property Minimum As Integer
            Get
                Return _minimum
            End Get
            Set(value As Integer)
                _minimum = value : OnPropertiesChanged()
            End Set
        End Property

        Public Property Maximum As Integer
            Get
                Return _maximum
            End Get
            Set(value As Integer)
                _maximum = value : OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>With ShowTitle on, the title is the position as a percentage of the range (else the position itself).</summary>
        Public Property PercentView As Boolean
            Get
                Return _percentView
            End Get
            Set(value As Boolean)
                _percentView = value : OnPropertiesChanged()
            End Set
        End Property

        Public Property ShowTitle As Boolean
            Get
                Return _showTitle
            End Get
            Set(value As Boolean)
                _showTitle = value : OnPropertiesChanged()
            End Set
        End Property

        Friend Overrides Function CreateEditor() As BaseEdit
            Return New ProgressBarControl(Me)
        End Function
    End Class

    Public Class RepositoryItemSpinEdit
        Inherits RepositoryItem

        Private _min As Decimal
        ''' <summary>
        ''' The default here is 100; in DevExpress, MaxValue defaults to 0, and 0 for both limits
        ''' means the value has no range limit.
        ''' </summary>
        Private _max As Decimal = 100D
        Private _increment As Decimal = 1D
        Private _isFloat As Boolean = True

        Public ReadOnly Property Buttons As New EditorButtonCollection()

        Public Property MinValue As Decimal
            Get
                Return _min
            End Get
            Set(value As Decimal)
                _min = value : OnPropertiesChanged()
            End Set
        End Property

        Public Property MaxValue As Decimal
            Get
                Return _max
            End Get
            Set(value As Decimal)
                _max = value : OnPropertiesChanged()
            End Set
        End Property

        Public Property Increment As Decimal
            Get
                Return _increment
            End Get
            Set(value As Decimal)
                _increment = value : OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>When off, the value is a whole number.</summary>
        Public Property IsFloatValue As Boolean
            Get
                Return _isFloat
            End Get
            Set(value As Boolean)
                _isFloat = value : OnPropertiesChanged()
            End Set
        End Property

        Friend Overrides Function CreateEditor() As BaseEdit
            Return New SpinEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemPictureEdit
        Inherits RepositoryItem

        Private _borderStyle As BorderStyles
        Private _sizeMode As PictureSizeMode
        Private _showMenu As Boolean = True

        Public Property BorderStyle As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(value As BorderStyles)
                _borderStyle = value : OnPropertiesChanged()
            End Set
        End Property

        Public Property SizeMode As PictureSizeMode
            Get
                Return _sizeMode
            End Get
            Set(value As PictureSizeMode)
                _sizeMode = value : OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>Whether a right-click offers the picture's copy menu.</summary>
        Public Property ShowMenu As Boolean
            Get
                Return _showMenu
            End Get
            Set(value As Boolean)
                _showMenu = value : OnPropertiesChanged()
            End Set
        End Property

        Friend Overrides Function CreateEditor() As BaseEdit
            Return New PictureEdit(Me)
        End Function
    End Class
End Namespace
