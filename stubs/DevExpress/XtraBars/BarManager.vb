' Stand-in for DevExpress's WinForms controls, built on Windows Forms: the bar manager. When its
' initialisation ends it builds each bar from its links: the main menu as a MenuStrip and the other top bars
' as ToolStrips in the form's top BarDockControl, the status bar as a StatusStrip in the bottom one, and each
' standalone bar as a ToolStrip in its StandaloneBarDockControl.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraBars
    Public Class BarManager
        Inherits Component
        Implements ISupportInitialize

        Private _built As Boolean
        Private _highlighted As BarItemLink

        Public Sub New(container As IContainer)
            Bars = New BarCollection()
            Items = New BarItemCollection(Me)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property Bars As BarCollection
        Public ReadOnly Property Items As BarItemCollection
        Public ReadOnly Property DockControls As New BarDockControlCollection()
        Public ReadOnly Property RepositoryItems As New BarRepositoryItemCollection()
        Public Property Form As Control
        Public Property MainMenu As Bar
        Public Property StatusBar As Bar
        Public Property MaxItemId As Integer
        Public Property ToolTipController As ToolTipController

        ''' <summary>Raised as the pointer moves onto a link (Link set) and off it (Link Nothing).</summary>
        Public Event HighlightedLinkChanged As EventHandler(Of HighlightedLinkChangedEventArgs)

        Friend Sub OnHighlightedLinkChanged(link As BarItemLink)
            If link Is _highlighted Then Return
            _highlighted = link
            RaiseEvent HighlightedLinkChanged(Me, New HighlightedLinkChangedEventArgs(link))
        End Sub

        ''' <summary>Opens the popup menu on a right-click on the control.</summary>
        Public Sub SetPopupContextMenu(control As Control, menu As PopupMenu)
            control.ContextMenuStrip = If(menu Is Nothing, Nothing, menu.Strip)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _built Then Return
            _built = True
            For Each bar In Bars.OrderBy(Function(b) b.DockRow).ThenBy(Function(b) b.DockCol)
                Dim target = FindDockControl(bar)
                If target Is Nothing Then Continue For
                Dim place = If(bar Is MainMenu, LinkPlace.MenuBar, If(bar Is StatusBar, LinkPlace.StatusBar, LinkPlace.ToolBar))
                Dim strip = bar.CreateStrip(place)
                target.AddStrip(strip)
                Dim owner = TryCast(Form, Form)
                If place = LinkPlace.MenuBar AndAlso owner IsNot Nothing Then owner.MainMenuStrip = DirectCast(strip, MenuStrip)
            Next
        End Sub

        Private Function FindDockControl(bar As Bar) As BarDockControl
            If bar.DockStyle = BarDockStyle.Standalone Then Return bar.StandaloneBarDockControl
            Dim side = If(bar.DockStyle = BarDockStyle.Bottom, DockStyle.Bottom, DockStyle.Top)
            Return DockControls.FirstOrDefault(Function(d) Not TypeOf d Is StandaloneBarDockControl AndAlso d.Dock = side)
        End Function

        ''' <summary>Adds the links to a strip or menu; in a tool bar the right-aligned links go last-first,
        ''' since a ToolStrip lays them out from its right edge, so they keep their order.</summary>
        Friend Shared Sub AddLinks(strip As ToolStrip, target As ToolStripItemCollection, infos As IEnumerable(Of LinkPersistInfo), place As LinkPlace)
            Dim rightAligned As New List(Of ToolStripItem)()
            Dim first = True
            For Each info In infos
                Dim link = info.Item.CreateLink(place, info.BeginGroup AndAlso Not first)
                first = False
                If place = LinkPlace.ToolBar AndAlso info.Item.Alignment = BarItemLinkAlignment.Right Then
                    For Each el In link.Elements
                        el.Alignment = ToolStripItemAlignment.Right
                    Next
                    rightAligned.AddRange(link.Elements)
                Else
                    target.AddRange(link.Elements.ToArray())
                End If
                If info.Item.FillsWidth(place) Then
                    Dim item = info.Item
                    AddHandler strip.Layout, Sub(s, e) item.FillWidth(link, strip)
                End If
            Next
            rightAligned.Reverse()
            target.AddRange(rightAligned.ToArray())
        End Sub
    End Class

    Public Class HighlightedLinkChangedEventArgs
        Inherits EventArgs

        Friend Sub New(link As BarItemLink)
            Me.Link = link
        End Sub

        Public ReadOnly Property Link As BarItemLink
    End Class

    Public Class BarCollection
        Inherits NotifyingCollection(Of Bar)
    End Class

    Public Class BarItemCollection
        Inherits NotifyingCollection(Of BarItem)

        Private ReadOnly _manager As BarManager

        Friend Sub New(manager As BarManager)
            _manager = manager
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As BarItem)
            MyBase.InsertItem(index, item)
            item.Manager = _manager
        End Sub
    End Class

    Public Class BarDockControlCollection
        Inherits Collections.ObjectModel.Collection(Of BarDockControl)
    End Class

    Public Class BarRepositoryItemCollection
        Inherits NotifyingCollection(Of RepositoryItem)
    End Class
End Namespace
