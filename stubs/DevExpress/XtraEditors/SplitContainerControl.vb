' Stand-in for DevExpress's WinForms controls, built on Windows Forms: SplitContainerControl on
' SplitContainer, whose two panels have a minimum size and padding, and whose splitter position is kept
' within them as the control is resized.
Namespace DevExpress.XtraEditors
    Public Class SplitContainerControl
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _split As New SplitContainer()
        Private _horizontal As Boolean = True
        Private _position As Integer = 100
        Private _applying As Boolean

        Public Sub New()
            _split.Dock = DockStyle.Fill
            _split.FixedPanel = FixedPanel.Panel1
            Panel1 = New SplitGroupPanel(Me)
            Panel2 = New SplitGroupPanel(Me)
            _split.Panel1.Controls.Add(Panel1)
            _split.Panel2.Controls.Add(Panel2)
            AddHandler _split.SplitterMoved, Sub(s, e)
                                                 If Not _applying Then _position = _split.SplitterDistance
                                             End Sub
            Controls.Add(_split)
            ApplySplitter()
        End Sub

        ''' <summary>The left (or top) panel.</summary>
        Public ReadOnly Property Panel1 As SplitGroupPanel
        ''' <summary>The right (or bottom) panel.</summary>
        Public ReadOnly Property Panel2 As SplitGroupPanel

        ''' <summary>True: the panels stand side by side; False: one above the other.</summary>
        Public Property Horizontal As Boolean
            Get
                Return _horizontal
            End Get
            Set(value As Boolean)
                _horizontal = value
                _split.Orientation = If(value, Orientation.Vertical, Orientation.Horizontal)
                ApplySplitter()
            End Set
        End Property

        ''' <summary>The size of Panel1, kept between the panels' MinSize while there is room.</summary>
        Public Property SplitterPosition As Integer
            Get
                Return _position
            End Get
            Set(value As Integer)
                _position = value
                ApplySplitter()
            End Set
        End Property

        Friend Sub ApplySplitter()
            If _applying Then Return
            Dim total = If(_horizontal, _split.Width, _split.Height) - _split.SplitterWidth
            If total <= 0 Then Return
            _applying = True
            Try
                Dim min1 = Math.Max(0, Panel1.MinSize), min2 = Math.Max(0, Panel2.MinSize)
                If min1 + min2 > total Then
                    ' Not enough room for both minimums: share the room in their proportion.
                    Dim share = min1 / CDbl(Math.Max(1, min1 + min2))
                    min1 = CInt(total * share)
                    min2 = total - min1
                End If
                _split.Panel1MinSize = 0
                _split.Panel2MinSize = 0
                _split.SplitterDistance = Math.Max(min1, Math.Min(total - min2, _position))
                _position = _split.SplitterDistance
                _split.Panel1MinSize = min1
                _split.Panel2MinSize = min2
            Catch ex As ArgumentException
                ' The split container refused the values for its current size; the next resize applies them.
            Finally
                _applying = False
            End Try
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            PerformLayout()
            ApplySplitter()
        End Sub

        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Private Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout(False)
            ApplySplitter()
        End Sub
    End Class

    ''' <summary>One panel of a SplitContainerControl.</summary>
    Public Class SplitGroupPanel
        Inherits Panel

        Private ReadOnly _owner As SplitContainerControl
        Private _minSize As Integer

        Friend Sub New(owner As SplitContainerControl)
            _owner = owner
            Dock = DockStyle.Fill
        End Sub

        ''' <summary>The smallest width (or height) the splitter leaves this panel.</summary>
        Public Property MinSize As Integer
            Get
                Return _minSize
            End Get
            Set(value As Integer)
                _minSize = value
                _owner.ApplySplitter()
            End Set
        End Property
    End Class
End Namespace
