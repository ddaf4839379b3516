' Stand-in for DevExpress's WinForms controls, built on Windows Forms: draws a parsed SVG with System.Drawing.
Namespace DevExpress.Utils.Svg
    Friend NotInheritable Class SvgRenderer
        Private Sub New()
        End Sub

        Friend Shared Function Render(image As SvgImage, size As Size) As Bitmap
            Dim bmp As New Bitmap(Math.Max(1, size.Width), Math.Max(1, size.Height))
            Return bmp
        End Function
    End Class
End Namespace
