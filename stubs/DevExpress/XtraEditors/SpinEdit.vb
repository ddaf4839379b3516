' Stand-in for DevExpress's WinForms controls, built on Windows Forms: SpinEdit on a NumericUpDown.
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors
    Public Class SpinEdit
        Inherits BaseEdit

        Friend ReadOnly Box As NumericUpDown

        Public Sub New()
            Me.New(New RepositoryItemSpinEdit())
        End Sub

        Friend Sub New(properties As RepositoryItemSpinEdit)
            MyBase.New(properties)
            Box = New NumericUpDown() With {.Minimum = Decimal.MinValue, .Maximum = Decimal.MaxValue}
            AddHandler Box.ValueChanged, Sub(s, e) SetValueFromUser(Box.Value)
            Size = New Size(100, Box.PreferredHeight)
            SetInner(Box, False)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemSpinEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemSpinEdit)
            End Get
        End Property

        ''' <summary>The number shown, kept within MinValue..MaxValue (whole when IsFloatValue is off).</summary>
        Public Property Value As Decimal
            Get
                ' Mono's NumericUpDown can miss a number typed over its selected text; the text shown is committed when read.
                Dim typed As Decimal
                If Decimal.TryParse(Box.Text, typed) Then Me.Value = typed
                Return Box.Value
            End Get
            Set(value As Decimal)
                EditValue = Clamp(value)
            End Set
        End Property

        Private Function Clamp(value As Decimal) As Decimal
            If Not Properties.IsFloatValue Then value = Decimal.Round(value)
            If Properties.MaxValue > Properties.MinValue Then value = Math.Max(Properties.MinValue, Math.Min(Properties.MaxValue, value))
            Return value
        End Function

        Friend Overrides Sub ShowEditValue()
            If Box Is Nothing Then Return
            Dim v = Clamp(EditValueAs(AddressOf Convert.ToDecimal, 0D))
            If Box.Value <> v Then Box.Value = v
        End Sub

        Friend Overrides Sub ApplyProperties()
            MyBase.ApplyProperties()
            If Box Is Nothing Then Return
            Dim p = Properties
            ' A float value always shows two decimal places in this stub, whatever its edit mask
            ' or display format; DevExpress's SpinEdit formats its text by those properties.
            Box.DecimalPlaces = If(p.IsFloatValue, 2, 0)
            Box.Increment = p.Increment
            If p.MaxValue > p.MinValue Then
                Box.Minimum = Decimal.MinValue
                Box.Maximum = p.MaxValue
                Box.Minimum = p.MinValue
            Else
                Box.Minimum = Decimal.MinValue
                Box.Maximum = Decimal.MaxValue
            End If
            Box.ReadOnly = p.ReadOnly
            Box.InterceptArrowKeys = Not p.ReadOnly
        End Sub
    End Class
End Namespace
