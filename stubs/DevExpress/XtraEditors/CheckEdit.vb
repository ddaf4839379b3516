' Stand-in for DevExpress's WinForms controls, built on Windows Forms: CheckEdit on a CheckBox.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors
    Public Class CheckEdit
        Inherits BaseEdit

        Friend ReadOnly Box As CheckBox

        Public Sub New()
            Me.New(New RepositoryItemCheckEdit())
        End Sub

        Friend Sub New(properties As RepositoryItemCheckEdit)
            MyBase.New(properties)
            Box = New CheckBox() With {.UseMnemonic = False, .AutoEllipsis = True}
            AddHandler Box.CheckedChanged, Sub(s, e)
                                               If ShowingValue Then Return
                                               SetValueFromUser(Box.Checked)
                                               Me.Properties.RaiseCheckedChanged(Me, EventArgs.Empty)
                                           End Sub
            Size = New Size(100, 20)
            SetInner(Box)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemCheckEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemCheckEdit)
            End Get
        End Property

        ''' <summary>
        ''' Checked knows only two states here: Nothing, DBNull or a value Convert.ToBoolean cannot
        ''' convert reads as False, whereas DevExpress's CheckEdit with AllowGrayed on shows a null
        ''' EditValue as the grayed, indeterminate state.
        ''' </summary>
        Public Property Checked As Boolean
            Get
                Return EditValueAs(AddressOf Convert.ToBoolean, False)
            End Get
            Set(value As Boolean)
                EditValue = value
            End Set
        End Property

        Friend Overrides Sub ShowEditValue()
            If Box Is Nothing Then Return
            Dim value = Checked
            If Box.Checked = value Then Return
            Box.Checked = value
            Properties.RaiseCheckedChanged(Me, EventArgs.Empty)
        End Sub

        Friend Overrides Sub ApplyProperties()
            MyBase.ApplyProperties()
            If Box Is Nothing Then Return
            Box.Text = Properties.Caption
            Box.AutoCheck = Not Properties.ReadOnly
            Select Case Properties.GlyphAlignment
                Case HorzAlignment.Far
                    Box.CheckAlign = ContentAlignment.MiddleRight : Box.TextAlign = ContentAlignment.MiddleLeft
                Case HorzAlignment.Center
                    Box.CheckAlign = ContentAlignment.MiddleCenter
                Case Else
                    Box.CheckAlign = ContentAlignment.MiddleLeft : Box.TextAlign = ContentAlignment.MiddleLeft
            End Select
            If Properties.AutoWidth Then
                Dim captionSize = TextRenderer.MeasureText(Box.Text, Box.Font, New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine)
                Size = New Size(captionSize.Width + 24, Math.Max(Height, captionSize.Height + 4))
            End If
        End Sub
    End Class
End Namespace
