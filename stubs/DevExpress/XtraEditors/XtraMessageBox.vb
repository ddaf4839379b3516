' Stand-in for DevExpress's WinForms controls, built on Windows Forms: XtraMessageBox on MessageBox.
Namespace DevExpress.XtraEditors
    Public NotInheritable Class XtraMessageBox
        Private Sub New()
        End Sub

        Public Shared Function Show(owner As IWin32Window, text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(owner, text, caption, buttons, icon)
        End Function
    End Class
End Namespace
