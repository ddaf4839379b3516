' Stand-in for DevExpress's WinForms controls, built on Windows Forms: application-wide settings.
Namespace DevExpress.XtraEditors
    Public NotInheritable Class WindowsFormsSettings
        Private Sub New()
        End Sub

        ''' <summary>The font the forms and controls of this library start with.</summary>
        Public Shared ReadOnly Property DefaultFont As Font
            Get
                Return Control.DefaultFont
            End Get
        End Property
    End Class
End Namespace
