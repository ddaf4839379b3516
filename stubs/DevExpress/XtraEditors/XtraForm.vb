' Stand-in for DevExpress's WinForms controls, built on Windows Forms: XtraForm on Form, with its own
' DpiChanged event (Mono's Form has none).
Namespace DevExpress.XtraEditors
    Public Class XtraForm
        Inherits Form

        ''' <summary>Raised when the form moves to a display of another DPI. Mono's Windows Forms reports no
        ''' such change, so under Mono it is not raised.</summary>
        Public Shadows Event DpiChanged As EventHandler(Of DpiChangedEventArgs)
    End Class

    Public Class DpiChangedEventArgs
        Inherits EventArgs
    End Class
End Namespace
