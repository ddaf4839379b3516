' Builds small single-colour SVG icons from inline markup and hands them out as DevExpress
' SvgImage objects, keeping one parsed image per icon key and colour. GetIcon normalises the
' requested colour and checks a shared dictionary under a lock. On a miss it asks GetSvgBody for
' the shapes, wraps them in a fixed 24-unit svg root, and parses the UTF-8 bytes through a memory
' stream. GetSvgBody maps an icon key to path, line, polyline, circle, rect or polygon elements
' whose stroke and fill take the given colour, and falls back to a plain circle. Nothing in the
' class removes cache entries, so each key and colour pair is parsed once and then kept.
Imports System.IO
Imports System.Collections.Generic
Imports System.Text
Imports DevExpress.Utils.Svg

Namespace Services
    ''' <summary>
    ''' Outline icons in the style of Bootstrap Icons as SvgImage, on a 24×24 viewBox, cached per colour.
    ''' </summary>
    Public NotInheritable Class SvgIconProvider
        ''' <summary>
        ''' Colour strings for the colorHex argument of GetIcon; HexStandard is also its default and
        ''' the fallback for blank input. Several constants hold the same value, so asking with any
        ''' of them builds the same cache key and returns the same SvgImage instance.
        ''' </summary>
        Public Const HexStandard As String = "#000000"
        Public Const HexPrimary As String = "#000000"
        Public Const HexMuted As String = "#000000"
        Public Const HexAccentBlue As String = "#3B6EA5"
        Public Const HexAccentTeal As String = "#2D7D7B"
        Public Const HexError As String = "#B91C1C"
        Public Const HexWarning As String = "#B45309"
        Public Const HexNormal As String = "#000000"
        Public Const HexWhite As String = "#FFFFFF"

        ''' <summary>
        ''' Maps "iconKey|colour" to the parsed image. Ordinal comparison makes keys case-sensitive:
        ''' "#b91c1c" and "#B91C1C" become two entries with two separate parses. A generic
        ''' Dictionary is not safe for concurrent writers, so every access happens while CacheLock
        ''' is held.
        ''' </summary>
        Private Shared ReadOnly Cache As New Dictionary(Of String, SvgImage)(StringComparer.Ordinal)
        ''' <summary>
        ''' Held across both the lookup and the build, so a second thread asking for the same key
        ''' waits and then finds the finished image instead of parsing it again.
        ''' </summary>
        Private Shared ReadOnly CacheLock As New Object()

        ''' <summary>
        ''' Private constructor: the class is used only through its Shared members and cannot be
        ''' created from outside.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns the cached image for the key and colour, creating it on the first request. Every
        ''' later call with an equal key gets back the same object, so a change a caller makes to it
        ''' is seen by every other holder. A key that GetSvgBody does not know still succeeds and is
        ''' cached, drawn as the fallback circle.
        ''' </summary>
        Public Shared Function GetIcon(ByVal iconKey As String, Optional ByVal colorHex As String = SvgIconProvider.HexStandard) As SvgImage
            ' Null, empty or whitespace falls back to HexStandard; anything else is trimmed but
            ' not otherwise checked. Example: " #B91C1C " becomes "#B91C1C", and Nothing becomes
            ' "#000000".
            Dim effectiveHex As String = If(String.IsNullOrWhiteSpace(colorHex), SvgIconProvider.HexStandard, colorHex.Trim())
            ' Example: GetIcon("save") and GetIcon("save", "#000000") both build "save|#000000"
            ' and share one entry. The separator keeps key and colour apart as long as icon keys
            ' contain no "|".
            Dim cacheKey As String = iconKey & "|" & effectiveHex

            SyncLock CacheLock
                Dim img As SvgImage = Nothing
                If Cache.TryGetValue(cacheKey, img) Then
                    Return img
                End If

                ' Markup is generated and parsed inside the lock, so only one thread builds a
                ' given entry; while one parse runs, callers asking for other keys also wait. The
                ' colour is written verbatim into stroke and fill attributes, so it must be an SVG
                ' colour string with no double quote or angle bracket, or the markup will not
                ' parse.
                Dim body As String = GetSvgBody(iconKey, effectiveHex)
                ' The root's width and height equal the viewBox size, so one drawing unit maps to
                ' one pixel at natural size, and each body from GetSvgBody is laid out in the 0 to
                ' 24 coordinate range.
                Dim svgMarkup As String = $"<svg xmlns=""http://www.w3.org/2000/svg"" viewBox=""0 0 24 24"" width=""24"" height=""24"">{body}</svg>"
                Dim bytes() As Byte = Encoding.UTF8.GetBytes(svgMarkup)
                Dim loaded As SvgImage

                ' If FromStream throws, the exception leaves GetIcon, SyncLock releases the lock
                ' and nothing is stored, so the next call for that key tries again.
                Using ms As New MemoryStream(bytes)
                    loaded = SvgImage.FromStream(ms)
                End Using

                ' Assignment through the indexer rather than Add; because the lock is still held,
                ' no other thread can have stored this key since TryGetValue missed.
                Cache(cacheKey) = loaded
                Return loaded
            End SyncLock
        End Function

        ''' <summary>
        ''' Returns the inner SVG elements for an icon key, with c written into each stroke and into
        ''' the fill of the solid parts. Keys not listed reach Case Else.
        ''' </summary>
        Private Shared Function GetSvgBody(ByVal iconKey As String, ByVal c As String) As String
            Select Case iconKey
                ' ── File / import ──────────────────────────────────────────────
                Case "manual"
                    ' Two page outlines that overlap between x=11 and x=13 and together form an
                    ' open book; the lower edge of each page curves into the spine through the
                    ' 1.5-radius arcs.
                    Return $"<path d=""M2 5.5A2.5 2.5 0 0 1 4.5 3H11a2 2 0 0 1 2 2v14.5a1.5 1.5 0 0 0-1.5-1.5H4.5A2.5 2.5 0 0 0 2 20.5z"" fill=""none"" stroke=""{c}"" stroke-width=""1.9"" stroke-linejoin=""round""/>" &
                           $"<path d=""M22 5.5A2.5 2.5 0 0 0 19.5 3H13a2 2 0 0 0-2 2v14.5a1.5 1.5 0 0 1 1.5-1.5h7a2.5 2.5 0 0 1 2.5 2.5z"" fill=""none"" stroke=""{c}"" stroke-width=""1.9"" stroke-linejoin=""round""/>"

                ' Lens circle centred at (10.5,10.5) with radius 6.5; the handle starts at
                ' (15.5,15.5), about 7.07 units from the centre and so just outside the rim, and
                ' runs diagonally to (20.5,20.5).
                Case "search"
                    ' Search
                    Return $"<circle cx=""10.5"" cy=""10.5"" r=""6.5"" fill=""none"" stroke=""{c}"" stroke-width=""2.1"" stroke-linecap=""round"" stroke-linejoin=""round""/>" &
                           $"<line x1=""15.5"" y1=""15.5"" x2=""20.5"" y2=""20.5"" stroke=""{c}"" stroke-width=""2.2"" stroke-linecap=""round""/>"

                ' ── Analysis toolbar ─────────────────────────────────────────
                Case "analyze"
                    ' Solid right-pointing triangle: fill and stroke both take c, and the
                    ' round-joined stroke softens the three tips.
                    Return $"<polygon points=""6,4 19,12 6,20"" fill=""{c}"" stroke=""{c}"" stroke-width=""1.5"" stroke-linejoin=""round""/>"

                Case "preview"
                    ' Eye: cubic curves from (2,12) to (22,12) and back form an almond outline,
                    ' with a pupil circle of radius 3 at the centre.
                    Return $"<path d=""M2,12 C4.8,7.2 8.2,5.5 12,5.5 C15.8,5.5 19.2,7.2 22,12 C19.2,16.8 15.8,18.5 12,18.5 C8.2,18.5 4.8,16.8 2,12 Z"" fill=""none"" stroke=""{c}"" stroke-width=""2"" stroke-linejoin=""round""/>" &
                           $"<circle cx=""12"" cy=""12"" r=""3"" fill=""none"" stroke=""{c}"" stroke-width=""2""/>"

                Case "cancel"
                    ' Circle of radius 9 with two diagonals running from 8.5 to 15.5, which is 3.5
                    ' units either side of the centre on each axis.
                    Return $"<circle cx=""12"" cy=""12"" r=""9"" fill=""none"" stroke=""{c}"" stroke-width=""2""/>" &
                           $"<line x1=""8.5"" y1=""8.5"" x2=""15.5"" y2=""15.5"" stroke=""{c}"" stroke-width=""2.1"" stroke-linecap=""round""/>" &
                           $"<line x1=""15.5"" y1=""8.5"" x2=""8.5"" y2=""15.5"" stroke=""{c}"" stroke-width=""2.1"" stroke-linecap=""round""/>"

                Case "save"
                    ' The body path cuts the top-right corner diagonally from (16.5,3.5) to
                    ' (20.5,7.5); the upper rect hangs from the top edge and the lower rect sits
                    ' on the bottom edge.
                    Return $"<path d=""M4,5 C4,4.2 4.7,3.5 5.5,3.5 L16.5,3.5 L20.5,7.5 L20.5,19 C20.5,19.8 19.8,20.5 19,20.5 L5.5,20.5 C4.7,20.5 4,19.8 4,19 Z"" fill=""none"" stroke=""{c}"" stroke-width=""1.9"" stroke-linejoin=""round""/>" &
                           $"<rect x=""8"" y=""3.5"" width=""7"" height=""5.5"" fill=""none"" stroke=""{c}"" stroke-width=""1.7""/>" &
                           $"<rect x=""7.5"" y=""13"" width=""9"" height=""7.5"" fill=""none"" stroke=""{c}"" stroke-width=""1.7""/>"

                Case "csv"
                    Return $"<path d=""M5,3.5 L14.5,3.5 L19.5,8.5 L19.5,20.5 L5,20.5 Z"" fill=""none"" stroke=""{c}"" stroke-width=""1.9"" stroke-linejoin=""round""/>" &
                           $"<polyline points=""14,3.5 14,9 19.5,9"" fill=""none"" stroke=""{c}"" stroke-width=""1.8"" stroke-linejoin=""round""/>" &
                           $"<line x1=""8"" y1=""13"" x2=""16.5"" y2=""13"" stroke=""{c}"" stroke-width=""1.8"" stroke-linecap=""round""/>" &
                           $"<line x1=""8"" y1=""16.5"" x2=""14.5"" y2=""16.5"" stroke=""{c}"" stroke-width=""1.8"" stroke-linecap=""round""/>"

                Case "copy"
                    ' The front sheet is a rounded rect. The back sheet is an open path that ends
                    ' at x=15 on its top side and at y=16.5 on its left side, where it reaches the
                    ' front sheet, so the two outlines do not cross.
                    Return $"<rect x=""9"" y=""8.5"" width=""11"" height=""12"" rx=""1.8"" fill=""none"" stroke=""{c}"" stroke-width=""1.9""/>" &
                           $"<path d=""M15,8.5 L15,5.3 C15,4.3 14.2,3.5 13.2,3.5 L5.8,3.5 C4.8,3.5 4,4.3 4,5.3 L4,14.7 C4,15.7 4.8,16.5 5.8,16.5 L9,16.5"" fill=""none"" stroke=""{c}"" stroke-width=""1.9"" stroke-linecap=""round"" stroke-linejoin=""round""/>"

                Case "paste"
                    ' Board drawn as an open path whose top edge stops at x=9 and x=15; the clip
                    ' rect spans exactly that gap, and two lines inside stand for text.
                    Return $"<path d=""M9,4.5 L6.5,4.5 C5.4,4.5 4.5,5.4 4.5,6.5 L4.5,19 C4.5,20.1 5.4,21 6.5,21 L17.5,21 C18.6,21 19.5,20.1 19.5,19 L19.5,6.5 C19.5,5.4 18.6,4.5 17.5,4.5 L15,4.5"" fill=""none"" stroke=""{c}"" stroke-width=""1.9"" stroke-linecap=""round""/>" &
                           $"<rect x=""9"" y=""2.8"" width=""6"" height=""3.5"" rx=""1"" fill=""none"" stroke=""{c}"" stroke-width=""1.8""/>" &
                           $"<line x1=""8.5"" y1=""11.5"" x2=""15.5"" y2=""11.5"" stroke=""{c}"" stroke-width=""1.8"" stroke-linecap=""round""/>" &
                           $"<line x1=""8.5"" y1=""15.5"" x2=""13.5"" y2=""15.5"" stroke=""{c}"" stroke-width=""1.8"" stroke-linecap=""round""/>"

                Case "clean"
                    ' Funnel polygon: a wide top edge at y=5 narrows to a stem between x=10 and
                    ' x=14, whose bottom slants from (14,18.5) down to (10,20.5).
                    Return $"<polygon points=""3.5,5 20.5,5 14,12.5 14,18.5 10,20.5 10,12.5"" fill=""none"" stroke=""{c}"" stroke-width=""1.9"" stroke-linejoin=""round""/>"

                Case "trash"
                    ' Lid line at y=6.5 with a handle path above it, a body that tapers from x
                    ' 6.5–17.5 at the top to about 7.5–16.5 at the base, and two vertical slats at
                    ' x=10 and x=14.
                    Return $"<line x1=""4.5"" y1=""6.5"" x2=""19.5"" y2=""6.5"" stroke=""{c}"" stroke-width=""1.9"" stroke-linecap=""round""/>" &
                           $"<path d=""M9,6.5 L9,4.5 C9,3.9 9.5,3.5 10.1,3.5 L13.9,3.5 C14.5,3.5 15,3.9 15,4.5 L15,6.5"" fill=""none"" stroke=""{c}"" stroke-width=""1.8""/>" &
                           $"<path d=""M6.5,6.5 L7.5,19.2 C7.6,20 8.2,20.5 9,20.5 L15,20.5 C15.8,20.5 16.4,20 16.5,19.2 L17.5,6.5"" fill=""none"" stroke=""{c}"" stroke-width=""1.9"" stroke-linejoin=""round""/>" &
                           $"<line x1=""10"" y1=""10.5"" x2=""10"" y2=""16.8"" stroke=""{c}"" stroke-width=""1.8"" stroke-linecap=""round""/>" &
                           $"<line x1=""14"" y1=""10.5"" x2=""14"" y2=""16.8"" stroke=""{c}"" stroke-width=""1.8"" stroke-linecap=""round""/>"

                ' ── Tree panel ────────────────────────────────────────────────
                Case "expand"
                    ' Two downward chevrons with their tips 6 units apart, at y=12 and y=18.
                    Return $"<polyline points=""6,6.5 12,12 18,6.5"" fill=""none"" stroke=""{c}"" stroke-width=""2.1"" stroke-linecap=""round"" stroke-linejoin=""round""/>" &
                           $"<polyline points=""6,12.5 12,18 18,12.5"" fill=""none"" stroke=""{c}"" stroke-width=""2.1"" stroke-linecap=""round"" stroke-linejoin=""round""/>"

                Case "collapse"
                    ' Mirror image of expand: two upward chevrons with their tips at y=12 and y=6.
                    Return $"<polyline points=""6,17.5 12,12 18,17.5"" fill=""none"" stroke=""{c}"" stroke-width=""2.1"" stroke-linecap=""round"" stroke-linejoin=""round""/>" &
                           $"<polyline points=""6,11.5 12,6 18,11.5"" fill=""none"" stroke=""{c}"" stroke-width=""2.1"" stroke-linecap=""round"" stroke-linejoin=""round""/>"

                ' Arc of radius 7.5 from (19.5,12) with large-arc and sweep flags 1,1, so it runs
                ' clockwise the long way round to (17.3,6.7) and leaves a gap at the upper right;
                ' the polyline puts an arrowhead corner next to that end.
                Case "refresh"
                    ' arrow-clockwise
                    Return $"<path d=""M19.5,12 A7.5,7.5 0 1,1 17.3,6.7"" fill=""none"" stroke=""{c}"" stroke-width=""2"" stroke-linecap=""round""/>" &
                           $"<polyline points=""17.8,3.5 17.8,7.5 13.8,7.5"" fill=""none"" stroke=""{c}"" stroke-width=""2"" stroke-linecap=""round"" stroke-linejoin=""round""/>"

                ' ── Pagination ────────────────────────────────────────────────
                Case "arrow_left"
                    ' Shaft from x=18.5 to 5.5 at y=12, with the head's point on the shaft's left
                    ' end; arrow_right is the same drawing mirrored about x=12.
                    Return $"<line x1=""18.5"" y1=""12"" x2=""5.5"" y2=""12"" stroke=""{c}"" stroke-width=""2.1"" stroke-linecap=""round""/>" &
                           $"<polyline points=""11,6.5 5.5,12 11,17.5"" fill=""none"" stroke=""{c}"" stroke-width=""2.1"" stroke-linecap=""round"" stroke-linejoin=""round""/>"

                Case "arrow_right"
                    Return $"<line x1=""5.5"" y1=""12"" x2=""18.5"" y2=""12"" stroke=""{c}"" stroke-width=""2.1"" stroke-linecap=""round""/>" &
                           $"<polyline points=""13,6.5 18.5,12 13,17.5"" fill=""none"" stroke=""{c}"" stroke-width=""2.1"" stroke-linecap=""round"" stroke-linejoin=""round""/>"

                ' ── Link actions ────────────────────────────────────────────
                Case "external"
                    ' box-arrow-up-right
                    Return $"<path d=""M14,4.5 L19.5,4.5 L19.5,10"" fill=""none"" stroke=""{c}"" stroke-width=""2"" stroke-linecap=""round"" stroke-linejoin=""round""/>" &
                           $"<line x1=""10.5"" y1=""13.5"" x2=""19.2"" y2=""4.8"" stroke=""{c}"" stroke-width=""2"" stroke-linecap=""round""/>" &
                           $"<path d=""M18,13.5 L18,18.2 C18,19.2 17.2,20 16.2,20 L5.8,20 C4.8,20 4,19.2 4,18.2 L4,7.8 C4,6.8 4.8,6 5.8,6 L10.5,6"" fill=""none"" stroke=""{c}"" stroke-width=""1.9"" stroke-linecap=""round"" stroke-linejoin=""round""/>"

                ' A short centre stroke from (10,14) to (14,10) joins two open rounded loops, one
                ' at the lower left and one at the upper right, each made of two cubic curves.
                Case "link"
                    ' link-45deg
                    Return $"<path d=""M10,14 L14,10"" stroke=""{c}"" stroke-width=""2"" stroke-linecap=""round""/>" &
                           $"<path d=""M13.5,15.5 L11.5,17.5 C9.8,19.2 7.1,19.2 5.5,17.5 C3.8,15.9 3.8,13.2 5.5,11.5 L7.5,9.5"" fill=""none"" stroke=""{c}"" stroke-width=""2"" stroke-linecap=""round""/>" &
                           $"<path d=""M10.5,8.5 L12.5,6.5 C14.2,4.8 16.9,4.8 18.5,6.5 C20.2,8.1 20.2,10.8 18.5,12.5 L16.5,14.5"" fill=""none"" stroke=""{c}"" stroke-width=""2"" stroke-linecap=""round""/>"

                ' Circle of radius 8.8 around an up arrow: a chevron with its tip at (12,8) and a
                ' shaft from y=8.5 to 16.2.
                Case "update"
                    Return $"<circle cx=""12"" cy=""12"" r=""8.8"" fill=""none"" stroke=""{c}"" stroke-width=""1.9""/>" &
                           $"<polyline points=""8.5,11.5 12,8 15.5,11.5"" fill=""none"" stroke=""{c}"" stroke-width=""2"" stroke-linecap=""round"" stroke-linejoin=""round""/>" &
                           $"<line x1=""12"" y1=""8.5"" x2=""12"" y2=""16.2"" stroke=""{c}"" stroke-width=""2"" stroke-linecap=""round""/>"

                ' ── Legend, status ──────────────────────────────────────────
                Case "info"
                    ' Circle with a vertical bar and a dot of radius 1.2 above it; the dot is
                    ' drawn with fill rather than stroke.
                    Return $"<circle cx=""12"" cy=""12"" r=""9"" fill=""none"" stroke=""{c}"" stroke-width=""1.9""/>" &
                           $"<line x1=""12"" y1=""11"" x2=""12"" y2=""16.2"" stroke=""{c}"" stroke-width=""2.1"" stroke-linecap=""round""/>" &
                           $"<circle cx=""12"" cy=""7.8"" r=""1.2"" fill=""{c}""/>"

                Case "table"
                    ' Rounded frame with horizontal rules at y=9.5 and 14.5. The single column
                    ' rule starts at y=9.5, so the top band stays undivided like a header row.
                    Return $"<rect x=""3.5"" y=""4.5"" width=""17"" height=""15"" rx=""1.8"" fill=""none"" stroke=""{c}"" stroke-width=""1.9""/>" &
                           $"<line x1=""3.5"" y1=""9.5"" x2=""20.5"" y2=""9.5"" stroke=""{c}"" stroke-width=""1.8""/>" &
                           $"<line x1=""3.5"" y1=""14.5"" x2=""20.5"" y2=""14.5"" stroke=""{c}"" stroke-width=""1.6""/>" &
                           $"<line x1=""9.5"" y1=""9.5"" x2=""9.5"" y2=""19.5"" stroke=""{c}"" stroke-width=""1.6""/>"

                ' Root box at the upper left and two child boxes on the right. One path holds two
                ' subpaths (the second M starts a new one): the trunk down from the root with a
                ' branch at y=18.5, and a branch at y=12. These heights are the vertical midpoints
                ' of the child boxes.
                Case "tree"
                    ' diagram-3 (a hierarchy drawing)
                    Return $"<rect x=""3.5"" y=""4"" width=""5.5"" height=""4"" rx=""1"" fill=""none"" stroke=""{c}"" stroke-width=""1.8""/>" &
                           $"<rect x=""12.5"" y=""10"" width=""8"" height=""4"" rx=""1"" fill=""none"" stroke=""{c}"" stroke-width=""1.8""/>" &
                           $"<rect x=""12.5"" y=""16.5"" width=""8"" height=""4"" rx=""1"" fill=""none"" stroke=""{c}"" stroke-width=""1.8""/>" &
                           $"<path d=""M6.2,8 L6.2,18.5 L12.5,18.5 M6.2,12 L12.5,12"" fill=""none"" stroke=""{c}"" stroke-width=""1.8"" stroke-linecap=""round"" stroke-linejoin=""round""/>"
                ' Four thick bars on a common baseline at y=19, with heights 7, 13, 9.5 and 4.5
                ' units (19 minus each top y).
                Case "words"
                    Return $"<line x1=""5"" y1=""19"" x2=""5"" y2=""12"" stroke=""{c}"" stroke-width=""2.5"" stroke-linecap=""round""/>" &
                           $"<line x1=""10"" y1=""19"" x2=""10"" y2=""6"" stroke=""{c}"" stroke-width=""2.5"" stroke-linecap=""round""/>" &
                           $"<line x1=""15"" y1=""19"" x2=""15"" y2=""9.5"" stroke=""{c}"" stroke-width=""2.5"" stroke-linecap=""round""/>" &
                           $"<line x1=""20"" y1=""19"" x2=""20"" y2=""14.5"" stroke=""{c}"" stroke-width=""2.5"" stroke-linecap=""round""/>"

                ' Same folded-page shape as csv with slightly different proportions: the fold
                ' meets at (14,8.5) and both text lines are 7.5 units long.
                Case "document"
                    ' file-earmark-text
                    Return $"<path d=""M5.5,3.5 L14.5,3.5 L19,8 L19,20.5 L5.5,20.5 Z"" fill=""none"" stroke=""{c}"" stroke-width=""1.9"" stroke-linejoin=""round""/>" &
                           $"<polyline points=""14,3.5 14,8.5 19,8.5"" fill=""none"" stroke=""{c}"" stroke-width=""1.8"" stroke-linejoin=""round""/>" &
                           $"<line x1=""8.5"" y1=""12"" x2=""16"" y2=""12"" stroke=""{c}"" stroke-width=""1.8"" stroke-linecap=""round""/>" &
                           $"<line x1=""8.5"" y1=""15.5"" x2=""16"" y2=""15.5"" stroke=""{c}"" stroke-width=""1.8"" stroke-linecap=""round""/>"

                ' Frame of 18 by 14 units. The first polyline rises from (6.2,15) to (6.2,9.2),
                ' dips to (9,12.6) and climbs again; the line at x=16.5 with the chevron below it
                ' forms the down arrow.
                Case "markdown"
                    ' markdown – letter M and a down arrow in a frame
                    Return $"<rect x=""3"" y=""5"" width=""18"" height=""14"" rx=""2"" fill=""none"" stroke=""{c}"" stroke-width=""1.9""/>" &
                           $"<polyline points=""6.2,15 6.2,9.2 9,12.6 11.8,9.2 11.8,15"" fill=""none"" stroke=""{c}"" stroke-width=""1.8"" stroke-linecap=""round"" stroke-linejoin=""round""/>" &
                           $"<line x1=""16.5"" y1=""9"" x2=""16.5"" y2=""14.8"" stroke=""{c}"" stroke-width=""1.8"" stroke-linecap=""round""/>" &
                           $"<polyline points=""14.3,12.8 16.5,15.2 18.7,12.8"" fill=""none"" stroke=""{c}"" stroke-width=""1.8"" stroke-linecap=""round"" stroke-linejoin=""round""/>"

                ' ── Category toolbar ─────────────────────────────────────────
                Case "exclude"
                    ' prohibition circle
                    Return $"<circle cx=""12"" cy=""12"" r=""8.8"" fill=""none"" stroke=""{c}"" stroke-width=""1.9""/>" &
                           $"<line x1=""7.8"" y1=""12"" x2=""16.2"" y2=""12"" stroke=""{c}"" stroke-width=""2.1"" stroke-linecap=""round""/>"

                ' Mirror of refresh: sweep flag 0 draws the arc anticlockwise from (4.5,12) to
                ' (6.7,6.7), so the arrowhead sits at the upper left.
                Case "reset"
                    ' arrow-counterclockwise
                    Return $"<path d=""M4.5,12 A7.5,7.5 0 1,0 6.7,6.7"" fill=""none"" stroke=""{c}"" stroke-width=""2"" stroke-linecap=""round""/>" &
                           $"<polyline points=""6.2,3.5 6.2,7.5 10.2,7.5"" fill=""none"" stroke=""{c}"" stroke-width=""2"" stroke-linecap=""round"" stroke-linejoin=""round""/>"

                ' Dashed 16-unit frame (3 units on, 2 off) around a filled 8-unit square centred
                ' at (12,12).
                Case "select_all"
                    Return $"<rect x=""4"" y=""4"" width=""16"" height=""16"" rx=""2"" fill=""none"" stroke=""{c}"" stroke-width=""1.8"" stroke-dasharray=""3,2""/>" &
                           $"<rect x=""8"" y=""8"" width=""8"" height=""8"" rx=""1"" fill=""{c}""/>"

                ' ── Settings ─────────────────────────────────────────────
                Case "settings"
                    ' gear
                    Return $"<circle cx=""12"" cy=""12"" r=""3.2"" fill=""none"" stroke=""{c}"" stroke-width=""1.9""/>" &
                           $"<path d=""M19.4,15 A1.65,1.65 0 0,0 19.73,16.82 L19.79,16.88 A2,2 0 1,1 16.96,19.71 L16.9,19.65 A1.65,1.65 0 0,0 15.08,19.32 A1.65,1.65 0 0,0 14.08,20.83 L14.08,21 A2,2 0 1,1 10.08,21 L10.08,20.91 A1.65,1.65 0 0,0 9,19.4 A1.65,1.65 0 0,0 7.18,19.73 L7.12,19.79 A2,2 0 1,1 4.29,16.96 L4.35,16.9 A1.65,1.65 0 0,0 4.68,15.08 A1.65,1.65 0 0,0 3.17,14.08 L3,14.08 A2,2 0 1,1 3,10.08 L3.09,10.08 A1.65,1.65 0 0,0 4.6,9 A1.65,1.65 0 0,0 4.27,7.18 L4.21,7.12 A2,2 0 1,1 7.04,4.29 L7.1,4.35 A1.65,1.65 0 0,0 8.92,4.68 L9,4.68 A1.65,1.65 0 0,0 10,3.17 L10,3 A2,2 0 1,1 14,3 L14,3.09 A1.65,1.65 0 0,0 15,4.6 A1.65,1.65 0 0,0 16.82,4.27 L16.88,4.21 A2,2 0 1,1 19.71,7.04 L19.65,7.1 A1.65,1.65 0 0,0 19.32,8.92 L19.32,9 A1.65,1.65 0 0,0 20.83,10 L21,10 A2,2 0 1,1 21,14 L20.91,14 A1.65,1.65 0 0,0 19.4,15 Z"" fill=""none"" stroke=""{c}"" stroke-width=""1.75"" stroke-linejoin=""round""/>"

                ' Card of 16 by 17 units with three text lines; the last is 5 units long against 8
                ' for the others.
                Case "detail"
                    ' card-text
                    Return $"<rect x=""4"" y=""3.5"" width=""16"" height=""17"" rx=""2"" fill=""none"" stroke=""{c}"" stroke-width=""1.9""/>" &
                           $"<line x1=""8"" y1=""8.5"" x2=""16"" y2=""8.5"" stroke=""{c}"" stroke-width=""1.9"" stroke-linecap=""round""/>" &
                           $"<line x1=""8"" y1=""12.5"" x2=""16"" y2=""12.5"" stroke=""{c}"" stroke-width=""1.8"" stroke-linecap=""round""/>" &
                           $"<line x1=""8"" y1=""16.5"" x2=""13"" y2=""16.5"" stroke=""{c}"" stroke-width=""1.8"" stroke-linecap=""round""/>"

                ' Rounded bracket open towards the right, with an arrow leaving it: the shaft runs
                ' from x=9.5 to 19.5, and the head's point is at x=19.5.
                Case "exit"
                    ' box-arrow (exit with an arrow)
                    Return $"<path d=""M10,4.5 L6,4.5 C4.9,4.5 4,5.4 4,6.5 L4,17.5 C4,18.6 4.9,19.5 6,19.5 L10,19.5"" fill=""none"" stroke=""{c}"" stroke-width=""1.9"" stroke-linecap=""round""/>" &
                           $"<line x1=""9.5"" y1=""12"" x2=""19.5"" y2=""12"" stroke=""{c}"" stroke-width=""2"" stroke-linecap=""round""/>" &
                           $"<polyline points=""15.5,8 19.5,12 15.5,16"" fill=""none"" stroke=""{c}"" stroke-width=""2"" stroke-linecap=""round"" stroke-linejoin=""round""/>"

                ' Any key not listed, the empty string included, gets a plain circle of radius 8.
                ' GetIcon therefore does not fail for an unknown key; it caches this placeholder
                ' under the key it was asked for.
                Case Else
                    Return $"<circle cx=""12"" cy=""12"" r=""8"" fill=""none"" stroke=""{c}"" stroke-width=""2""/>"
            End Select
        End Function
    End Class
End Namespace
