' Stand-in for DevExpress's WinForms controls, built on Windows Forms: lays out and draws label text with
' the <b>, <i>, <u>, <color=#RRGGBB>, <href=url> and <br> tags (the tags themselves are never drawn).
Imports System.Drawing.Text
Imports System.Text.RegularExpressions

Namespace DevExpress.XtraEditors
    Friend NotInheritable Class FormattedText
        ''' <summary>
        ''' Only these six tags are recognised; other DevExpress formatting tags such as
        ''' &lt;size=…&gt; or &lt;s&gt; do not match this pattern and are drawn as plain text.
        ''' </summary>
        Private Shared ReadOnly TagPattern As New Regex("<(/?)(b|i|u|color|href|br)(?:\s*=\s*([^>]*))?\s*/?>", RegexOptions.IgnoreCase)
        ''' <summary>Bold and italic variants of the fonts in use, made once each.</summary>
        Private Shared ReadOnly StyledFonts As New Dictionary(Of String, Font)()
        Private Shared ReadOnly TokenPattern As New Regex("\r\n|\n|[ \t]+|[\x21-\x7E]+|.", RegexOptions.Singleline)

        ''' <summary>One piece of text drawn in one style at one place.</summary>
        Friend Class Piece
            Public Text As String
            Public Font As Font
            Public Color As Color
            Public Href As String
            Public Underline As Boolean
            Public Bounds As RectangleF
        End Class

        Private Class Run
            Public Text As String
            Public Bold As Boolean
            Public Italic As Boolean
            Public Underline As Boolean
            Public Color As Color
            Public Href As String
        End Class

        Private Sub New()
        End Sub

        Private Shared Function Parse(text As String, allowHtml As Boolean) As List(Of Run)
            Dim runs As New List(Of Run)()
            If String.IsNullOrEmpty(text) Then Return runs
            If Not allowHtml Then
                runs.Add(New Run With {.Text = text})
                Return runs
            End If
            Dim bold = 0, italic = 0, underline = 0
            Dim colors As New Stack(Of Color)()
            Dim links As New Stack(Of String)()
            Dim pos = 0
            Dim add = Sub(s As String)
                          If s.Length = 0 Then Return
                          runs.Add(New Run With {.Text = Net.WebUtility.HtmlDecode(s), .Bold = bold > 0, .Italic = italic > 0, .Underline = underline > 0,
                                                 .Color = If(colors.Count > 0, colors.Peek(), Color.Empty), .Href = If(links.Count > 0, links.Peek(), Nothing)})
                      End Sub
            For Each m As Match In TagPattern.Matches(text)
                add(text.Substring(pos, m.Index - pos))
                pos = m.Index + m.Length
                Dim closing = m.Groups(1).Value = "/"
                Dim arg = m.Groups(3).Value.Trim().Trim(""""c, "'"c)
                Select Case m.Groups(2).Value.ToLowerInvariant()
                    Case "b" : bold = Math.Max(0, bold + If(closing, -1, 1))
                    Case "i" : italic = Math.Max(0, italic + If(closing, -1, 1))
                    Case "u" : underline = Math.Max(0, underline + If(closing, -1, 1))
                    Case "br" : add(vbLf)
                    Case "color"
                        If closing Then
                            If colors.Count > 0 Then colors.Pop()
                        Else
                            colors.Push(ParseColor(arg))
                        End If
                    Case "href"
                        If closing Then
                            If links.Count > 0 Then links.Pop()
                        Else
                            links.Push(arg)
                        End If
                End Select
            Next
            add(text.Substring(pos))
            Return runs
        End Function

        Private Shared Function ParseColor(value As String) As Color
            Try
                If value.StartsWith("#") Then Return ColorTranslator.FromHtml(value)
                Dim parts = value.Split(","c)
                If parts.Length = 3 Then Return Color.FromArgb(CInt(parts(0)), CInt(parts(1)), CInt(parts(2)))
                Return Color.FromName(value)
            Catch ex As Exception
                Return Color.Empty
            End Try
        End Function

        ''' <summary>
        ''' Lays the text out from the top-left of a box of the given width (0: unlimited), returning the pieces
        ''' and the size they take. With wrap off, a line wider than the box is cut with an ellipsis when trim is on.
        ''' </summary>
        Friend Shared Function Layout(g As Graphics, text As String, allowHtml As Boolean, baseFont As Font, width As Integer,
                                      wrap As Boolean, trim As Boolean, hAlign As Utils.HorzAlignment, ByRef size As Size) As List(Of Piece)
            Dim pieces As New List(Of Piece)()
            Dim lines As New List(Of List(Of Piece))()
            Dim line As New List(Of Piece)()
            lines.Add(line)
            Dim fmt = CType(StringFormat.GenericTypographic.Clone(), StringFormat)
            fmt.FormatFlags = fmt.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
            Dim x As Single = 0
            Dim limit = If(width > 0, CSng(width), Single.MaxValue)
            Dim cut = False
            Dim fontFor = Function(r As Run) As Font
                              Dim style = baseFont.Style
                              If r.Bold Then style = style Or FontStyle.Bold
                              If r.Italic Then style = style Or FontStyle.Italic
                              If style = baseFont.Style Then Return baseFont
                              Dim key = baseFont.Name & "|" & baseFont.Size & "|" & CInt(baseFont.Unit) & "|" & CInt(style)
                              SyncLock StyledFonts
                                  Dim f As Font = Nothing
                                  If Not StyledFonts.TryGetValue(key, f) Then
                                      f = New Font(baseFont, style)
                                      StyledFonts(key) = f
                                  End If
                                  Return f
                              End SyncLock
                          End Function
            Dim measure = Function(s As String, f As Font) As Single
                              Return g.MeasureString(s, f, PointF.Empty, fmt).Width
                          End Function
            ' Glyphs from a fallback font (Japanese text in a Latin font) stand taller than the font's own
            ' line height, so each piece takes the height the text really measures.
            Dim tall = Function(s As String, f As Font) As Single
                           Return Math.Max(f.GetHeight(g), g.MeasureString(s, f, PointF.Empty, fmt).Height)
                       End Function
            Dim newLine = Sub()
                              line = New List(Of Piece)()
                              lines.Add(line)
                              x = 0
                              cut = False
                          End Sub
            For Each r In Parse(text, allowHtml)
                Dim f = fontFor(r)
                Dim addPiece = Sub(s As String) line.Add(New Piece With {.Text = s, .Font = f, .Color = r.Color, .Href = r.Href, .Underline = r.Underline OrElse r.Href IsNot Nothing,
                                                                        .Bounds = New RectangleF(x, 0, measure(s, f), tall(s, f))})
                For Each m As Match In TokenPattern.Matches(r.Text)
                    Dim tok = m.Value
                    If tok = vbLf OrElse tok = vbCrLf Then
                        newLine()
                        Continue For
                    End If
                    If cut Then Continue For
                    Dim w = measure(tok, f)
                    If x + w > limit Then
                        If wrap Then
                            If tok.Trim().Length = 0 Then Continue For
                            If x > 0 Then newLine()
                            ' A word wider than the whole box is broken between characters.
                            While w > limit AndAlso tok.Length > 1
                                Dim n = 1
                                While n < tok.Length AndAlso measure(tok.Substring(0, n + 1), f) <= limit
                                    n += 1
                                End While
                                addPiece(tok.Substring(0, n))
                                newLine()
                                tok = tok.Substring(n)
                                w = measure(tok, f)
                            End While
                        ElseIf trim Then
                            Dim ell = ChrW(&H2026)
                            Dim n = tok.Length
                            While n > 0 AndAlso x + measure(tok.Substring(0, n) & ell, f) > limit
                                n -= 1
                            End While
                            tok = tok.Substring(0, n) & ell
                            w = measure(tok, f)
                            cut = True
                        End If
                    End If
                    addPiece(tok)
                    x += w
                Next
            Next
            Dim y As Single = 0
            Dim maxWidth As Single = 0
            For Each l In lines
                Dim lineHeight = baseFont.GetHeight(g)
                Dim lineWidth As Single = 0
                ' Trailing blanks take no room at the end of a line.
                Dim last = l.Count - 1
                While last >= 0 AndAlso l(last).Text.Trim().Length = 0
                    last -= 1
                End While
                For i = 0 To l.Count - 1
                    lineHeight = Math.Max(lineHeight, l(i).Bounds.Height)
                    If i <= last Then lineWidth = l(i).Bounds.Right
                Next
                Dim offset As Single = 0
                If width > 0 AndAlso hAlign = Utils.HorzAlignment.Center Then offset = (width - lineWidth) / 2
                If width > 0 AndAlso hAlign = Utils.HorzAlignment.Far Then offset = width - lineWidth
                For i = 0 To last
                    Dim p = l(i)
                    p.Bounds = New RectangleF(p.Bounds.X + offset, y + lineHeight - p.Bounds.Height, p.Bounds.Width, p.Bounds.Height)
                    pieces.Add(p)
                Next
                maxWidth = Math.Max(maxWidth, lineWidth)
                y += lineHeight
            Next
            size = New Size(CInt(Math.Ceiling(maxWidth)) + 1, CInt(Math.Ceiling(y)))
            Return pieces
        End Function

        Friend Shared Sub Draw(g As Graphics, pieces As List(Of Piece), origin As Point, foreColor As Color, linkColor As Color)
            Dim fmt = StringFormat.GenericTypographic
            g.TextRenderingHint = TextRenderingHint.AntiAlias
            For Each p In pieces
                Dim c = If(Not p.Color.IsEmpty, p.Color, If(p.Href IsNot Nothing, linkColor, foreColor))
                Using b As New SolidBrush(c)
                    g.DrawString(p.Text, p.Font, b, p.Bounds.X + origin.X, p.Bounds.Y + origin.Y, fmt)
                    ' Underlines are drawn here: Mono's font underline misses Latin text and sits apart under Japanese.
                    If p.Underline Then g.FillRectangle(b, p.Bounds.X + origin.X, p.Bounds.Bottom + origin.Y - 2, p.Bounds.Width, 1)
                End Using
            Next
        End Sub
    End Class
End Namespace
