' Stand-in for DevExpress's WinForms controls, built on Windows Forms: draws a parsed SVG (path, line,
' polyline, polygon, rect, circle, ellipse, g) with System.Drawing, scaled from its viewBox.
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Xml

Namespace DevExpress.Utils.Svg
    ''' <summary>
    ''' Reads no class or style attribute, no rules inside a style element and no transform
    ''' attribute. Shapes coloured through CSS classes therefore fall back to a black fill, and
    ''' transformed elements draw untransformed. DevExpress's SVG rendering applies class-based
    ''' styles, on which its palette colouring rests, and also applies transforms.
    ''' </summary>
    Friend NotInheritable Class SvgRenderer
        Private Shared ReadOnly NumberPattern As New Regex("[-+]?(?:\d+\.?\d*|\.\d+)(?:[eE][-+]?\d+)?")
        Private Shared ReadOnly PathTokenPattern As New Regex("[MmLlHhVvCcSsQqTtAaZz]|" & NumberPattern.ToString())

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Draws the colours exactly as written in the SVG, with no skin palette or colorization
        ''' mode applied. DevExpress recolours its SVG icons to match the active skin.
        ''' </summary>
        Friend Shared Function Render(image As SvgImage, size As Size) As Bitmap
            Dim bmp As New Bitmap(Math.Max(1, size.Width), Math.Max(1, size.Height))
            Dim root = image.Root
            Dim box = Numbers(root.GetAttribute("viewBox"))
            If box.Count < 4 Then box = New List(Of Single) From {0, 0, Number(root.GetAttribute("width"), size.Width), Number(root.GetAttribute("height"), size.Height)}
            Using g = Graphics.FromImage(bmp)
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.PixelOffsetMode = PixelOffsetMode.HighQuality
                Dim scale = Math.Min(bmp.Width / Math.Max(0.0001F, box(2)), bmp.Height / Math.Max(0.0001F, box(3)))
                g.TranslateTransform((bmp.Width - box(2) * scale) / 2, (bmp.Height - box(3) * scale) / 2)
                g.ScaleTransform(scale, scale)
                g.TranslateTransform(-box(0), -box(1))
                DrawChildren(g, root, New Dictionary(Of String, String)())
            End Using
            Return bmp
        End Function

        Private Shared ReadOnly Inherited As String() = {"fill", "stroke", "stroke-width", "stroke-linecap", "stroke-linejoin", "stroke-dasharray", "opacity"}

        Private Shared Sub DrawChildren(g As Graphics, parent As XmlElement, style As Dictionary(Of String, String))
            For Each node As XmlNode In parent.ChildNodes
                Dim el = TryCast(node, XmlElement)
                If el Is Nothing Then Continue For
                Dim own As New Dictionary(Of String, String)(style)
                For Each name In Inherited
                    If el.HasAttribute(name) Then own(name) = el.GetAttribute(name)
                Next
                If el.LocalName = "g" Then
                    DrawChildren(g, el, own)
                    Continue For
                End If
                Using path = ShapePath(el)
                    If path IsNot Nothing Then Paint(g, path, own, el.LocalName = "line" OrElse el.LocalName = "polyline")
                End Using
            Next
        End Sub

        Private Shared Function ShapePath(el As XmlElement) As GraphicsPath
            Dim path As New GraphicsPath()
            Select Case el.LocalName
                Case "path"
                    AddPathData(path, el.GetAttribute("d"))
                Case "line"
                    path.AddLine(Number(el.GetAttribute("x1")), Number(el.GetAttribute("y1")), Number(el.GetAttribute("x2")), Number(el.GetAttribute("y2")))
                Case "polyline", "polygon"
                    Dim n = Numbers(el.GetAttribute("points"))
                    Dim pts As New List(Of PointF)()
                    For i = 0 To n.Count - 2 Step 2
                        pts.Add(New PointF(n(i), n(i + 1)))
                    Next
                    If pts.Count < 2 Then Return Nothing
                    path.AddLines(pts.ToArray())
                    If el.LocalName = "polygon" Then path.CloseFigure()
                Case "rect"
                    Dim x = Number(el.GetAttribute("x")), y = Number(el.GetAttribute("y"))
                    Dim w = Number(el.GetAttribute("width")), h = Number(el.GetAttribute("height"))
                    Dim rx = Number(el.GetAttribute("rx"), Number(el.GetAttribute("ry")))
                    Dim ry = Number(el.GetAttribute("ry"), rx)
                    rx = Math.Min(rx, w / 2) : ry = Math.Min(ry, h / 2)
                    If rx > 0 AndAlso ry > 0 Then
                        path.AddArc(x, y, rx * 2, ry * 2, 180, 90)
                        path.AddArc(x + w - rx * 2, y, rx * 2, ry * 2, 270, 90)
                        path.AddArc(x + w - rx * 2, y + h - ry * 2, rx * 2, ry * 2, 0, 90)
                        path.AddArc(x, y + h - ry * 2, rx * 2, ry * 2, 90, 90)
                        path.CloseFigure()
                    Else
                        path.AddRectangle(New RectangleF(x, y, w, h))
                    End If
                Case "circle"
                    Dim r = Number(el.GetAttribute("r"))
                    path.AddEllipse(Number(el.GetAttribute("cx")) - r, Number(el.GetAttribute("cy")) - r, r * 2, r * 2)
                Case "ellipse"
                    Dim rx = Number(el.GetAttribute("rx")), ry = Number(el.GetAttribute("ry"))
                    path.AddEllipse(Number(el.GetAttribute("cx")) - rx, Number(el.GetAttribute("cy")) - ry, rx * 2, ry * 2)
                Case Else
                    path.Dispose()
                    Return Nothing
            End Select
            Return path
        End Function

        Private Shared Sub Paint(g As Graphics, path As GraphicsPath, style As Dictionary(Of String, String), openShape As Boolean)
            Dim opacity = Number(Value(style, "opacity"), 1)
            Dim fill = ParseColor(Value(style, "fill"), If(openShape, Color.Empty, Color.Black), opacity)
            If Not fill.IsEmpty AndAlso path.PointCount > 2 Then
                Using b As New SolidBrush(fill)
                    g.FillPath(b, path)
                End Using
            End If
            Dim stroke = ParseColor(Value(style, "stroke"), Color.Empty, opacity)
            If stroke.IsEmpty Then Return
            Using pen As New Pen(stroke, Number(Value(style, "stroke-width"), 1))
                Select Case Value(style, "stroke-linecap")
                    Case "round" : pen.StartCap = LineCap.Round : pen.EndCap = LineCap.Round
                    Case "square" : pen.StartCap = LineCap.Square : pen.EndCap = LineCap.Square
                End Select
                Select Case Value(style, "stroke-linejoin")
                    Case "round" : pen.LineJoin = LineJoin.Round
                    Case "bevel" : pen.LineJoin = LineJoin.Bevel
                End Select
                Dim dashes = Numbers(Value(style, "stroke-dasharray"))
                If dashes.Count > 0 AndAlso dashes.Any(Function(d) d > 0) Then
                    If dashes.Count Mod 2 = 1 Then dashes.AddRange(dashes.ToArray())
                    pen.DashPattern = dashes.Select(Function(d) Math.Max(0.01F, d / pen.Width)).ToArray()
                End If
                g.DrawPath(pen, path)
            End Using
        End Sub

        Private Shared Function Value(style As Dictionary(Of String, String), name As String) As String
            Dim v As String = Nothing
            Return If(style.TryGetValue(name, v), v.Trim(), "")
        End Function

        Private Shared Function ParseColor(text As String, fallback As Color, opacity As Single) As Color
            If text = "" Then Return If(fallback.IsEmpty, fallback, Color.FromArgb(CInt(255 * opacity), fallback))
            If text = "none" OrElse text = "transparent" Then Return Color.Empty
            Dim c As Color
            Try
                c = If(text.StartsWith("#") AndAlso text.Length = 4,
                       Color.FromArgb(Convert.ToInt32(New String(text(1), 2), 16), Convert.ToInt32(New String(text(2), 2), 16), Convert.ToInt32(New String(text(3), 2), 16)),
                       ColorTranslator.FromHtml(text))
            Catch ex As Exception
                Return fallback
            End Try
            Return Color.FromArgb(CInt(c.A * Math.Max(0, Math.Min(1, opacity))), c)
        End Function

        Private Shared Function Number(text As String, Optional fallback As Single = 0) As Single
            Dim m = NumberPattern.Match(If(text, ""))
            Return If(m.Success, Single.Parse(m.Value, CultureInfo.InvariantCulture), fallback)
        End Function

        Private Shared Function Numbers(text As String) As List(Of Single)
            Return (From m As Match In NumberPattern.Matches(If(text, "")) Select Single.Parse(m.Value, CultureInfo.InvariantCulture)).ToList()
        End Function

        ''' <summary>Adds the figures of SVG path data (all commands, absolute and relative) to the path.</summary>
        Private Shared Sub AddPathData(path As GraphicsPath, data As String)
            Dim tokens = (From m As Match In PathTokenPattern.Matches(If(data, "")) Select m.Value).ToList()
            Dim i = 0
            Dim cmd = "M"c
            Dim cur, start, lastCtrl As PointF
            Dim lastCmd = " "c
            Dim num = Function() As Single
                          Dim v = Single.Parse(tokens(i), CultureInfo.InvariantCulture)
                          i += 1
                          Return v
                      End Function
            Dim flag = Function() As Boolean
                           ' Arc flags may be written together ("0 01" or "011"); read one digit at a time.
                           Dim t = tokens(i)
                           If t.Length > 1 AndAlso (t(0) = "0"c OrElse t(0) = "1"c) AndAlso Not t.Contains(".") Then
                               tokens(i) = t.Substring(1)
                               Return t(0) = "1"c
                           End If
                           i += 1
                           Return t <> "0"
                       End Function
            While i < tokens.Count
                If Char.IsLetter(tokens(i)(0)) AndAlso tokens(i) <> "e" Then
                    cmd = tokens(i)(0)
                    i += 1
                    If cmd = "Z"c OrElse cmd = "z"c Then
                        path.CloseFigure()
                        cur = start
                        lastCmd = cmd
                        Continue While
                    End If
                End If
                If i >= tokens.Count Then Exit While
                Dim rel = Char.IsLower(cmd)
                Dim ox = If(rel, cur.X, 0F), oy = If(rel, cur.Y, 0F)
                Select Case Char.ToUpperInvariant(cmd)
                    Case "M"c
                        Dim p = New PointF(num() + ox, num() + oy)
                        path.StartFigure()
                        cur = p : start = p
                        cmd = If(rel, "l"c, "L"c)
                    Case "L"c
                        Dim p = New PointF(num() + ox, num() + oy)
                        path.AddLine(cur, p) : cur = p
                    Case "H"c
                        Dim p = New PointF(num() + ox, cur.Y)
                        path.AddLine(cur, p) : cur = p
                    Case "V"c
                        Dim p = New PointF(cur.X, num() + If(rel, cur.Y, 0F))
                        path.AddLine(cur, p) : cur = p
                    Case "C"c
                        Dim c1 = New PointF(num() + ox, num() + oy), c2 = New PointF(num() + ox, num() + oy), p = New PointF(num() + ox, num() + oy)
                        path.AddBezier(cur, c1, c2, p) : lastCtrl = c2 : cur = p
                    Case "S"c
                        Dim c1 = If("CcSs".Contains(lastCmd), New PointF(2 * cur.X - lastCtrl.X, 2 * cur.Y - lastCtrl.Y), cur)
                        Dim c2 = New PointF(num() + ox, num() + oy), p = New PointF(num() + ox, num() + oy)
                        path.AddBezier(cur, c1, c2, p) : lastCtrl = c2 : cur = p
                    Case "Q"c
                        Dim q = New PointF(num() + ox, num() + oy), p = New PointF(num() + ox, num() + oy)
                        AddQuadratic(path, cur, q, p) : lastCtrl = q : cur = p
                    Case "T"c
                        Dim q = If("QqTt".Contains(lastCmd), New PointF(2 * cur.X - lastCtrl.X, 2 * cur.Y - lastCtrl.Y), cur)
                        Dim p = New PointF(num() + ox, num() + oy)
                        AddQuadratic(path, cur, q, p) : lastCtrl = q : cur = p
                    Case "A"c
                        Dim rx = num(), ry = num(), angle = num()
                        Dim large = flag(), sweep = flag()
                        Dim p = New PointF(num() + ox, num() + oy)
                        AddArc(path, cur, rx, ry, angle, large, sweep, p) : cur = p
                    Case Else
                        i += 1
                End Select
                lastCmd = cmd
            End While
        End Sub

        Private Shared Sub AddQuadratic(path As GraphicsPath, p0 As PointF, q As PointF, p As PointF)
            path.AddBezier(p0, New PointF(p0.X + 2 / 3.0F * (q.X - p0.X), p0.Y + 2 / 3.0F * (q.Y - p0.Y)),
                           New PointF(p.X + 2 / 3.0F * (q.X - p.X), p.Y + 2 / 3.0F * (q.Y - p.Y)), p)
        End Sub

        ''' <summary>An SVG elliptical arc (endpoint form) as cubic Bézier segments of at most 90 degrees.</summary>
        Private Shared Sub AddArc(path As GraphicsPath, p1 As PointF, rx As Double, ry As Double, angleDeg As Double, large As Boolean, sweep As Boolean, p2 As PointF)
            rx = Math.Abs(rx) : ry = Math.Abs(ry)
            If rx = 0 OrElse ry = 0 OrElse (p1.X = p2.X AndAlso p1.Y = p2.Y) Then
                path.AddLine(p1, p2)
                Return
            End If
            Dim phi = angleDeg * Math.PI / 180, cosPhi = Math.Cos(phi), sinPhi = Math.Sin(phi)
            Dim dx = (p1.X - p2.X) / 2.0, dy = (p1.Y - p2.Y) / 2.0
            Dim x1 = cosPhi * dx + sinPhi * dy, y1 = -sinPhi * dx + cosPhi * dy
            Dim lambda = x1 * x1 / (rx * rx) + y1 * y1 / (ry * ry)
            If lambda > 1 Then rx *= Math.Sqrt(lambda) : ry *= Math.Sqrt(lambda)
            Dim num = rx * rx * ry * ry - rx * rx * y1 * y1 - ry * ry * x1 * x1
            Dim den = rx * rx * y1 * y1 + ry * ry * x1 * x1
            Dim coef = Math.Sqrt(Math.Max(0, num / den)) * If(large = sweep, -1, 1)
            Dim cx1 = coef * rx * y1 / ry, cy1 = -coef * ry * x1 / rx
            Dim cx = cosPhi * cx1 - sinPhi * cy1 + (p1.X + p2.X) / 2.0
            Dim cy = sinPhi * cx1 + cosPhi * cy1 + (p1.Y + p2.Y) / 2.0
            Dim theta1 = Math.Atan2((y1 - cy1) / ry, (x1 - cx1) / rx)
            Dim theta2 = Math.Atan2((-y1 - cy1) / ry, (-x1 - cx1) / rx)
            Dim delta = theta2 - theta1
            If sweep AndAlso delta < 0 Then delta += 2 * Math.PI
            If Not sweep AndAlso delta > 0 Then delta -= 2 * Math.PI
            Dim segments = CInt(Math.Ceiling(Math.Abs(delta) / (Math.PI / 2)))
            Dim stepAngle = delta / segments
            Dim t = 4 / 3.0 * Math.Tan(stepAngle / 4)
            Dim pointAt = Function(a As Double) As PointF
                              Dim ex = rx * Math.Cos(a), ey = ry * Math.Sin(a)
                              Return New PointF(CSng(cosPhi * ex - sinPhi * ey + cx), CSng(sinPhi * ex + cosPhi * ey + cy))
                          End Function
            Dim derivAt = Function(a As Double) As PointF
                              Dim ex = -rx * Math.Sin(a), ey = ry * Math.Cos(a)
                              Return New PointF(CSng(cosPhi * ex - sinPhi * ey), CSng(sinPhi * ex + cosPhi * ey))
                          End Function
            Dim a0 = theta1
            Dim from = p1
            For s = 1 To segments
                Dim a1 = a0 + stepAngle
                Dim d0 = derivAt(a0), d1 = derivAt(a1)
                Dim [to] = If(s = segments, p2, pointAt(a1))
                path.AddBezier(from, New PointF(CSng(from.X + t * d0.X), CSng(from.Y + t * d0.Y)),
                               New PointF(CSng([to].X - t * d1.X), CSng([to].Y - t * d1.Y)), [to])
                from = [to]
                a0 = a1
            Next
        End Sub
    End Class
End Namespace
