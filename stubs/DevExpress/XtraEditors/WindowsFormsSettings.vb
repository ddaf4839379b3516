' Stand-in for DevExpress's WinForms controls, built on Windows Forms: application-wide settings.
Namespace DevExpress.XtraEditors
    Public NotInheritable Class WindowsFormsSettings
        Private Shared _defaultFont As Font

        Private Sub New()
        End Sub

        ''' <summary>The font the forms and controls of this library start with.</summary>
        Public Shared Property DefaultFont As Font
            Get
                Return If(_defaultFont, Control.DefaultFont)
            End Get
            Set(value As Font)
                _defaultFont = value
            End Set
        End Property
    End Class
End Namespace
