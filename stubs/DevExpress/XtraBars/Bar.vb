' Stand-in for DevExpress's WinForms controls, built on Windows Forms: a bar (main menu, tool bar, status bar
' or standalone bar), its options, and the dock controls the bar manager puts the bars in.
Imports DevExpress.XtraEditors

Namespace DevExpress.XtraBars
    Public Enum BarDockStyle
        None
        Top
        Bottom
        Standalone
    End Enum

    Public Enum BarCanDockStyle
        All
        Bottom
        Standalone
    End Enum

    Public Class Bar
        Public Property BarName As String = ""
        Public Property Text As String = ""
        Public Property DockRow As Integer
        Public Property DockCol As Integer
        Public Property DockStyle As BarDockStyle
        Public Property CanDockStyle As BarCanDockStyle
        Public Property StandaloneBarDockControl As StandaloneBarDockControl
        Public ReadOnly Property LinksPersistInfo As New LinksInfo()
        Public ReadOnly Property OptionsBar As New BarOptions()

        Friend Function CreateStrip(place As LinkPlace) As ToolStrip
            Dim strip As ToolStrip
            Select Case place
                Case LinkPlace.MenuBar
                    strip = New MenuStrip()
                    If OptionsBar.MultiLine Then strip.LayoutStyle = ToolStripLayoutStyle.Flow
                Case LinkPlace.StatusBar
                    strip = New StatusStrip() With {.SizingGrip = False}
                Case Else
                    strip = New ToolStrip()
            End Select
            strip.Font = WindowsFormsSettings.DefaultFont
            strip.Name = BarName
            strip.Text = Text
            strip.GripStyle = If(OptionsBar.DrawDragBorder, ToolStripGripStyle.Visible, ToolStripGripStyle.Hidden)
            strip.ShowItemToolTips = True
            BarManager.AddLinks(strip, strip.Items, LinksPersistInfo, place)
            Return strip
        End Function
    End Class

    ''' <summary>The bar options. The stand-in's bars always take their whole row and offer no customisation,
    ''' closing or dragging; DrawDragBorder shows the grip, MultiLine lets the main menu wrap.</summary>
    Public Class BarOptions
        Public Property AllowQuickCustomization As Boolean = True
        Public Property DisableClose As Boolean
        Public Property DisableCustomization As Boolean
        Public Property DrawDragBorder As Boolean = True
        Public Property MultiLine As Boolean
        Public Property UseWholeRow As Boolean
    End Class

    ''' <summary>Holds the bars docked at one side of the form, stacked in DockRow order, and is as tall as they are.</summary>
    Public Class BarDockControl
        Inherits Control

        Private ReadOnly _strips As New List(Of ToolStrip)()

        Public Property Manager As BarManager

        Friend Sub AddStrip(strip As ToolStrip)
            strip.Dock = DockStyle.Top
            _strips.Add(strip)
            Controls.Add(strip)
            ' Docking goes from the back of the z-order, so each new strip is brought to the front to stand
            ' below the ones added before it.
            Controls.SetChildIndex(strip, 0)
            AddHandler strip.SizeChanged, Sub(s, e) FitHeight()
            FitHeight()
        End Sub

        Private Function ContentHeight() As Integer
            Return _strips.Sum(Function(s) s.Height)
        End Function

        Private Sub FitHeight()
            Height = ContentHeight()
        End Sub

        Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
            If _strips.Count = 0 Then Return MyBase.GetPreferredSize(proposedSize)
            Return New Size(Width, ContentHeight())
        End Function
    End Class

    ''' <summary>A dock control placed anywhere on the form, holding the standalone bar that names it.</summary>
    Public Class StandaloneBarDockControl
        Inherits BarDockControl
    End Class
End Namespace
