' Stand-in for DevExpress's WinForms controls, built on Windows Forms: the bar items (buttons, sub-menus,
' static texts, in-place editors). Each place an item stands in is a link, shown by a ToolStrip item that
' follows the item's caption, state, visibility, hint and image at once.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraBars
    Public Enum BarItemVisibility
        Always
        Never
    End Enum

    Public Enum BarItemPaintStyle
        Standard
        Caption
        CaptionGlyph
    End Enum

    Public Enum BarItemLinkAlignment
        [Default]
        Right
    End Enum

    Public Enum BarStaticItemSize
        None
        Spring
    End Enum

    ''' <summary>Where a link stands, which decides the ToolStrip item that shows it.</summary>
    Friend Enum LinkPlace
        MenuBar
        Menu
        ToolBar
        StatusBar
    End Enum

    Public Class BarItemAppearances
        Public ReadOnly Property Normal As New AppearanceObject()
        Public ReadOnly Property Hovered As New AppearanceObject()
        Public ReadOnly Property Pressed As New AppearanceObject()
    End Class

    Public MustInherit Class BarItem
        Private _caption As String = ""
        Private _enabled As Boolean = True
        Private _hint As String = ""
        Private _visibility As BarItemVisibility
        Private _paintStyle As BarItemPaintStyle
        Private _alignment As BarItemLinkAlignment
        Friend ReadOnly Links As New List(Of BarItemLink)()
        Friend Manager As BarManager

        Protected Sub New()
            AddHandler ImageOptions.Changed, Sub(s, e) UpdateLinks()
            AddHandler ItemAppearance.Normal.Changed, Sub(s, e) UpdateLinks()
        End Sub

        Public Property Id As Integer
        Public Property Name As String = ""
        Public ReadOnly Property ItemAppearance As New BarItemAppearances()
        Public ReadOnly Property ImageOptions As New Utils.ImageOptions()

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "") : UpdateLinks()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value : UpdateLinks()
            End Set
        End Property

        ''' <summary>The tool tip of every link of the item.</summary>
        Public Property Hint As String
            Get
                Return _hint
            End Get
            Set(value As String)
                _hint = If(value, "") : UpdateLinks()
            End Set
        End Property

        Public Property Visibility As BarItemVisibility
            Get
                Return _visibility
            End Get
            Set(value As BarItemVisibility)
                _visibility = value : UpdateLinks()
            End Set
        End Property

        ''' <summary>Caption shows the text only, CaptionGlyph the image and text; Standard shows only the image
        ''' in tool and status bars when there is one.</summary>
        Public Property PaintStyle As BarItemPaintStyle
            Get
                Return _paintStyle
            End Get
            Set(value As BarItemPaintStyle)
                _paintStyle = value : UpdateLinks()
            End Set
        End Property

        ''' <summary>Right puts the link at the right end of a tool bar (the links so placed keep their order).</summary>
        Public Property Alignment As BarItemLinkAlignment
            Get
                Return _alignment
            End Get
            Set(value As BarItemLinkAlignment)
                _alignment = value : UpdateLinks()
            End Set
        End Property

        Public Event ItemClick As EventHandler(Of ItemClickEventArgs)

        ''' <summary>Creates the link that shows this item in a bar or menu; beginGroup puts a separator before it.</summary>
        Friend Function CreateLink(place As LinkPlace, beginGroup As Boolean) As BarItemLink
            Dim link As New BarItemLink(Me, place)
            If beginGroup Then link.Elements.Add(New ToolStripSeparator())
            link.Main = CreateElement(link)
            link.Elements.Add(link.Main)
            Dim el = link.Main
            AddHandler el.Click, Sub(s, e) RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me, link))
            AddHandler el.MouseEnter, Sub(s, e)
                                          ApplyAppearance(el, ItemAppearance.Hovered)
                                          If Manager IsNot Nothing Then Manager.OnHighlightedLinkChanged(link)
                                      End Sub
            AddHandler el.MouseLeave, Sub(s, e)
                                          ApplyAppearance(el, ItemAppearance.Normal)
                                          If Manager IsNot Nothing Then Manager.OnHighlightedLinkChanged(Nothing)
                                      End Sub
            AddHandler el.MouseDown, Sub(s, e) ApplyAppearance(el, ItemAppearance.Pressed)
            AddHandler el.MouseUp, Sub(s, e) ApplyAppearance(el, ItemAppearance.Hovered)
            Links.Add(link)
            UpdateLink(link)
            Return link
        End Function

        ''' <summary>The ToolStrip item for a new link (an item may add more elements to link.Elements first).</summary>
        Friend Overridable Function CreateElement(link As BarItemLink) As ToolStripItem
            If link.Place = LinkPlace.MenuBar OrElse link.Place = LinkPlace.Menu Then Return New ToolStripMenuItem()
            Return New ToolStripButton()
        End Function

        Friend Sub UpdateLinks()
            For Each link In Links
                UpdateLink(link)
            Next
        End Sub

        Private Sub UpdateLink(link As BarItemLink)
            Dim shown = _visibility = BarItemVisibility.Always
            Dim relayout = False
            For Each el In link.Elements
                relayout = relayout OrElse el.Available <> shown
                el.Available = shown
                el.Enabled = _enabled
            Next
            UpdateMain(link)
            ' Mono does not lay out the strip again when an item hidden at its last layout is shown.
            If relayout AndAlso link.Main.Owner IsNot Nothing Then link.Main.Owner.PerformLayout()
        End Sub

        ''' <summary>Shows the caption, hint, image and appearance on the link's main element.</summary>
        Friend Overridable Sub UpdateMain(link As BarItemLink)
            Dim el = link.Main
            el.Text = _caption
            el.ToolTipText = _hint
            Dim image = ImageOptions.GetImage()
            el.Image = image
            el.DisplayStyle = GetDisplayStyle(link.Place, image IsNot Nothing)
            If link.Place = LinkPlace.ToolBar Then
                el.Alignment = If(_alignment = BarItemLinkAlignment.Right, ToolStripItemAlignment.Right, ToolStripItemAlignment.Left)
            End If
            ApplyAppearance(el, ItemAppearance.Normal)
        End Sub

        ''' <summary>Whether a link in this place takes the width the other links of its strip leave.</summary>
        Friend Overridable Function FillsWidth(place As LinkPlace) As Boolean
            Return False
        End Function

        Friend Overridable ReadOnly Property FillMinWidth As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>Widens a filling link to the room its strip leaves.</summary>
        Friend Sub FillWidth(link As BarItemLink, strip As ToolStrip)
            Dim el = link.Main
            el.AutoSize = False
            Dim used = 0
            For Each it As ToolStripItem In strip.Items
                If it Is el OrElse Not it.Available Then Continue For
                used += If(it.AutoSize, it.GetPreferredSize(Size.Empty).Width, it.Width) + it.Margin.Horizontal
            Next
            Dim width = Math.Max(FillMinWidth, strip.DisplayRectangle.Width - used - el.Margin.Horizontal - 4)
            If el.Width <> width Then el.Width = width
        End Sub

        Friend Overridable Function GetDisplayStyle(place As LinkPlace, hasImage As Boolean) As ToolStripItemDisplayStyle
            If Not hasImage OrElse place = LinkPlace.MenuBar Then Return ToolStripItemDisplayStyle.Text
            If place = LinkPlace.Menu Then Return ToolStripItemDisplayStyle.ImageAndText
            Select Case _paintStyle
                Case BarItemPaintStyle.Caption : Return ToolStripItemDisplayStyle.Text
                Case BarItemPaintStyle.CaptionGlyph : Return ToolStripItemDisplayStyle.ImageAndText
                Case Else : Return ToolStripItemDisplayStyle.Image
            End Select
        End Function

        ''' <summary>Applies a state's font and fore colour, falling back to the normal state's for what it leaves unset.</summary>
        Private Sub ApplyAppearance(el As ToolStripItem, state As AppearanceObject)
            Dim normal = ItemAppearance.Normal
            If state.Options.UseFont Then
                el.Font = state.Font
            ElseIf normal.Options.UseFont Then
                el.Font = normal.Font
            End If
            If state.Options.UseForeColor Then
                el.ForeColor = state.ForeColor
            ElseIf normal.Options.UseForeColor Then
                el.ForeColor = normal.ForeColor
            End If
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    ''' <summary>A sub-menu: a menu of its own links.</summary>
    Public Class BarSubItem
        Inherits BarItem

        Public ReadOnly Property LinksPersistInfo As New LinksInfo()

        Friend Overrides Function CreateElement(link As BarItemLink) As ToolStripItem
            Dim el As ToolStripDropDownItem
            If link.Place = LinkPlace.MenuBar OrElse link.Place = LinkPlace.Menu Then
                el = New ToolStripMenuItem()
            Else
                el = New ToolStripDropDownButton()
            End If
            el.DropDown.Font = WindowsFormsSettings.DefaultFont
            BarManager.AddLinks(el.DropDown, el.DropDownItems, LinksPersistInfo, LinkPlace.Menu)
            Return el
        End Function
    End Class

    ''' <summary>A text; in a status bar with AutoSize Spring it takes the room the other links leave.</summary>
    Public Class BarStaticItem
        Inherits BarItem

        Private _autoSize As BarStaticItemSize
        Private _border As BorderStyles

        Public Property AutoSize As BarStaticItemSize
            Get
                Return _autoSize
            End Get
            Set(value As BarStaticItemSize)
                _autoSize = value : UpdateLinks()
            End Set
        End Property

        Public Property Border As BorderStyles
            Get
                Return _border
            End Get
            Set(value As BorderStyles)
                _border = value : UpdateLinks()
            End Set
        End Property

        Friend Overrides Function CreateElement(link As BarItemLink) As ToolStripItem
            If link.Place = LinkPlace.StatusBar Then Return New ToolStripStatusLabel() With {.TextAlign = ContentAlignment.MiddleLeft}
            Return New ToolStripLabel()
        End Function

        Friend Overrides Sub UpdateMain(link As BarItemLink)
            MyBase.UpdateMain(link)
            Dim label = TryCast(link.Main, ToolStripStatusLabel)
            If label IsNot Nothing Then
                label.BorderSides = If(_border = BorderStyles.NoBorder, ToolStripStatusLabelBorderSides.None, ToolStripStatusLabelBorderSides.All)
            End If
        End Sub

        Friend Overrides Function GetDisplayStyle(place As LinkPlace, hasImage As Boolean) As ToolStripItemDisplayStyle
            Return If(hasImage, ToolStripItemDisplayStyle.ImageAndText, ToolStripItemDisplayStyle.Text)
        End Function

        Friend Overrides Function FillsWidth(place As LinkPlace) As Boolean
            Return place = LinkPlace.StatusBar AndAlso _autoSize = BarStaticItemSize.Spring
        End Function
    End Class

    ''' <summary>Hosts, in each link, an editor built from the repository item set as Edit, with EditValue kept
    ''' in step between the item and every editor; the caption stands before the editor.</summary>
    Public Class BarEditItem
        Inherits BarItem

        Private _editValue As Object
        Private _editWidth As Integer = 100
        Private _autoFillWidth As Boolean
        Private _minWidth As Integer
        Private _canOpenEdit As Boolean = True

        Public Property Edit As RepositoryItem

        Public Property EditValue As Object
            Get
                Return _editValue
            End Get
            Set(value As Object)
                If Object.Equals(_editValue, value) Then Return
                _editValue = value
                For Each link In Links
                    If link.Editor IsNot Nothing Then link.Editor.EditValue = value
                Next
            End Set
        End Property

        Public Property EditWidth As Integer
            Get
                Return _editWidth
            End Get
            Set(value As Integer)
                If _editWidth = value Then Return
                _editWidth = value : UpdateLinks()
            End Set
        End Property

        ''' <summary>In a tool bar, the editor takes the width the other links leave (never under MinWidth).</summary>
        Public Property AutoFillWidth As Boolean
            Get
                Return _autoFillWidth
            End Get
            Set(value As Boolean)
                _autoFillWidth = value : UpdateLinks()
            End Set
        End Property

        Public Property MinWidth As Integer
            Get
                Return _minWidth
            End Get
            Set(value As Integer)
                _minWidth = value : UpdateLinks()
            End Set
        End Property

        ''' <summary>When off, the hosted editor takes no focus (a display such as a progress bar).</summary>
        Public Property CanOpenEdit As Boolean
            Get
                Return _canOpenEdit
            End Get
            Set(value As Boolean)
                _canOpenEdit = value : UpdateLinks()
            End Set
        End Property

        Friend Overrides Function CreateElement(link As BarItemLink) As ToolStripItem
            link.CaptionLabel = New ToolStripLabel()
            link.Elements.Add(link.CaptionLabel)
            If Edit Is Nothing Then Return New ToolStripLabel()
            Dim editor = Edit.CreateEditor()
            link.Editor = editor
            editor.EditValue = _editValue
            AddHandler editor.EditValueChanged, Sub(s, e) EditValue = editor.EditValue
            Dim host As New ToolStripControlHost(editor) With {.AutoSize = False}
            host.Size = New Size(_editWidth, editor.Height)
            Return host
        End Function

        Friend Overrides Sub UpdateMain(link As BarItemLink)
            link.CaptionLabel.Text = Caption
            link.CaptionLabel.Available = link.CaptionLabel.Available AndAlso Caption.Length > 0
            Dim host = TryCast(link.Main, ToolStripControlHost)
            If host Is Nothing Then Return
            If Not _autoFillWidth OrElse link.Place <> LinkPlace.ToolBar Then host.Width = _editWidth
            If link.Place = LinkPlace.ToolBar Then
                host.Alignment = If(Alignment = BarItemLinkAlignment.Right, ToolStripItemAlignment.Right, ToolStripItemAlignment.Left)
                link.CaptionLabel.Alignment = host.Alignment
            End If
            ' Mono's ToolStripControlHost leaves a hidden host's control on screen, so it is hidden too.
            link.Editor.Visible = host.Available
            link.Editor.TabStop = _canOpenEdit
            Dim tips = If(Manager Is Nothing, Nothing, Manager.ToolTipController)
            ToolTipController.Show(tips, link.Editor, Hint)
            If link.Editor.Inner IsNot Nothing Then ToolTipController.Show(tips, link.Editor.Inner, Hint)
        End Sub

        Friend Overrides Function FillsWidth(place As LinkPlace) As Boolean
            Return place = LinkPlace.ToolBar AndAlso _autoFillWidth
        End Function

        Friend Overrides ReadOnly Property FillMinWidth As Integer
            Get
                Return _minWidth
            End Get
        End Property
    End Class

    ''' <summary>One place an item stands in: its ToolStrip elements (a group separator, an editor's caption, the item).</summary>
    Public Class BarItemLink
        Private ReadOnly _item As BarItem
        Friend ReadOnly Place As LinkPlace
        Friend ReadOnly Elements As New List(Of ToolStripItem)()
        Friend Main As ToolStripItem
        Friend CaptionLabel As ToolStripLabel
        Friend Editor As BaseEdit

        Friend Sub New(item As BarItem, place As LinkPlace)
            _item = item
            Me.Place = place
        End Sub

        Public ReadOnly Property Item As BarItem
            Get
                Return _item
            End Get
        End Property
    End Class

    Public Class ItemClickEventArgs
        Inherits EventArgs

        Friend Sub New(item As BarItem, link As BarItemLink)
            Me.Item = item
            Me.Link = link
        End Sub

        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property Link As BarItemLink
    End Class

    ''' <summary>An item in a bar or menu, the second argument of LinkPersistInfo starting a group before it.</summary>
    Public Class LinkPersistInfo
        Friend ReadOnly Item As BarItem
        Friend ReadOnly BeginGroup As Boolean

        Public Sub New(item As BarItem)
            Me.New(item, False)
        End Sub

        Public Sub New(item As BarItem, beginGroup As Boolean)
            Me.Item = item
            Me.BeginGroup = beginGroup
        End Sub
    End Class

    Public Class LinksInfo
        Inherits NotifyingCollection(Of LinkPersistInfo)
    End Class
End Namespace
