' Stand-in for DevExpress's WinForms controls, built on Windows Forms: a progress bar that draws its
' position and, with ShowTitle, its percentage (or the position itself when PercentView is off).
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors
    ''' <summary>
    ''' This class is Friend here and built only from an item, while DevExpress's ProgressBarControl
    ''' is public and has a parameterless constructor.
    ''' </summary>
    Friend Class ProgressBarControl
        Inherits BaseEdit

        Friend Sub New(properties As RepositoryItemProgressBar)
            MyBase.New(properties)
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
            SetStyle(ControlStyles.Selectable, False)
            Size = New Size(100, 18)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemProgressBar
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemProgressBar)
            End Get
        End Property

        ''' <summary>EditValue clamped into Minimum..Maximum.</summary>
        Friend ReadOnly Property Position As Integer
            Get
                ' Position is Friend and read-only here, so the bar moves only through EditValue;
                ' in DevExpress, Position is public and can be set.
                Return Math.Max(Properties.Minimum, Math.Min(Properties.Maximum, EditValueAs(AddressOf Convert.ToInt32, Properties.Minimum)))
            End Get
        End Property

        Friend Overrides Sub ShowEditValue()
            Invalidate()
        End Sub

        Friend Overrides Sub ApplyProperties()
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            Dim r = New Rectangle(0, 0, Width - 1, Height - 1)
            g.Clear(SystemColors.Window)
            Dim range = Math.Max(1, Properties.Maximum - Properties.Minimum)
            Dim fraction = (Position - Properties.Minimum) / CDbl(range)
            Dim fillWidth = CInt(Math.Round((r.Width - 1) * fraction))
            If fillWidth > 0 Then
                Using b As New SolidBrush(SystemColors.Highlight)
                    g.FillRectangle(b, 1, 1, fillWidth, r.Height - 1)
                End Using
            End If
            g.DrawRectangle(SystemPens.ControlDark, r)
            If Properties.ShowTitle Then
                Dim title = If(Properties.PercentView, CInt(Math.Round(fraction * 100)).ToString() & "%", Position.ToString())
                TextRenderer.DrawText(g, title, Properties.Appearance.GetFont(Font), r, Properties.Appearance.GetForeColor(ForeColor),
                                      TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
            End If
        End Sub
    End Class
End Namespace
