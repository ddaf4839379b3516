' Stand-in for DevExpress's WinForms controls, built on Windows Forms: a popup menu of bar item links, shown
' as a ContextMenuStrip, with BeforePopup raised (and able to cancel) each time it is about to open.
Imports DevExpress.XtraEditors

Namespace DevExpress.XtraBars
    Public Class PopupMenu
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly _strip As New ContextMenuStrip()
        Private _built As Boolean

        Public Sub New(container As IContainer)
            _strip.ShowItemToolTips = True
            _strip.Font = WindowsFormsSettings.DefaultFont
            AddHandler _strip.Opening, Sub(s, e) RaiseEvent BeforePopup(Me, e)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property LinksPersistInfo As New LinksInfo()
        Public Property Manager As BarManager
        Public Property Name As String = ""

        Public Event BeforePopup As CancelEventHandler

        ''' <summary>The menu, its links made on first use.</summary>
        Friend ReadOnly Property Strip As ContextMenuStrip
            Get
                If Not _built Then
                    _built = True
                    BarManager.AddLinks(_strip, _strip.Items, LinksPersistInfo, LinkPlace.Menu)
                End If
                Return _strip
            End Get
        End Property

        ''' <summary>Opens the menu at a screen point.</summary>
        Public Sub ShowPopup(point As Point)
            Strip.Show(point)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Dim unused = Strip
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _strip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
