' Stand-in for DevExpress's WinForms controls, built on Windows Forms: an SVG image parsed from a stream
' and drawn with System.Drawing.
Imports System.IO
Imports System.Xml

Namespace DevExpress.Utils.Svg
    Public Class SvgImage
        Private ReadOnly _root As XmlElement

        Private Sub New(root As XmlElement)
            _root = root
        End Sub

        ''' <summary>Parses an SVG document; throws when the stream holds no &lt;svg&gt; element.</summary>
        Public Shared Function FromStream(stream As Stream) As SvgImage
            Dim doc As New XmlDocument() With {.XmlResolver = Nothing}
            doc.Load(stream)
            Dim root = doc.DocumentElement
            If root Is Nothing OrElse root.LocalName <> "svg" Then Throw New FormatException("The stream holds no <svg> element.")
            Return New SvgImage(root)
        End Function

        Friend ReadOnly Property Root As XmlElement
            Get
                Return _root
            End Get
        End Property

        ''' <summary>Draws the image scaled into a new bitmap of the given size.</summary>
        Friend Function Render(size As Size) As Bitmap
            Return SvgRenderer.Render(Me, size)
        End Function
    End Class
End Namespace
