#Region "Imports"
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports DevExpress.Utils
Imports DevExpress.XtraEditors
#End Region

Namespace Services
''' <summary>
''' Works out where forms are shown and how large they are.
''' </summary>
Public NotInheritable Class FormLocationHelper

    ''' <summary>
    ''' The per-monitor (V2) API of Windows 10 1607 and later. Reads the DPI of a form's window.
    ''' </summary>
    <DllImport("user32.dll")>
    Private Shared Function GetDpiForWindow(hwnd As IntPtr) As UInteger
    End Function

    ''' <summary>
    ''' 96 DPI is the logical unit. Saved sizes and default offsets are expressed at this DPI.
    ''' </summary>
    Private Const BaseDpi As Double = 96.0
    Private Const DefaultChildOffsetAt96Dpi As Integer = 80

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the form's current DPI. A DeviceDpi above 96 (for example after a DevExpress skin
    ''' or theme change) is taken first. At 96, the default, the real DPI is looked up through
    ''' GetDpiForWindow and then Graphics.DpiX.
    ''' </summary>
    Public Shared Function GetEffectiveDpi(form As Form) As Integer
        ' A null or disposed form reports 96, so callers always get a positive divisor.
        If form Is Nothing OrElse form.IsDisposed Then
            Return CInt(BaseDpi)
        End If

        ' A DeviceDpi above 96 is taken as it is. A value of exactly 96 may just be the default,
        ' so the checks below look for the real DPI. It is read late-bound: where Form has no
        ' DeviceDpi (Mono) the read throws a catchable exception and counts as 0.
        Dim deviceDpi As Integer = 0
        Try : deviceDpi = CObj(form).DeviceDpi : Catch : End Try
        If deviceDpi > BaseDpi Then
            Return deviceDpi
        End If

        If form.IsHandleCreated Then
            Try
                ' Only values from 72 to 960 are accepted. The Try keeps a missing or failing
                ' entry point from escaping.
                Dim hwndDpi As UInteger = GetDpiForWindow(form.Handle)
                If hwndDpi >= 72 AndAlso hwndDpi <= 960 Then
                    Return CInt(hwndDpi)
                End If
            Catch
            End Try
        End If

        Try
            Using g As Graphics = form.CreateGraphics()
                If g.DpiX >= 72 Then
                    Return CInt(g.DpiX)
                End If
            End Using
        Catch
        End Try

        ' This is reached when every probe failed or reported less than 72.
        If deviceDpi > 0 Then
            Return deviceDpi
        End If
        Return CInt(BaseDpi)
    End Function

    Public Shared Function GetDpiScale(form As Form) As Double
        Return GetEffectiveDpi(form) / BaseDpi
    End Function

    ''' <summary>
    ''' Converts a value at 96 DPI to the form's current DPI. Used for pixel offsets made at run
    ''' time in auto-scaled DevExpress forms.
    ''' </summary>
    Public Shared Function ScaleLogicalPx(form As Form, logicalPx As Integer) As Integer
        ' CInt rounds to the nearest integer, with halves going to even. For example, 80 logical
        ' pixels at 144 DPI become 120.
        Return CInt(logicalPx * GetDpiScale(form))
    End Function

    ''' <summary>
    ''' Stores the form's bounds, DPI and window state in UserAppSettings. A minimized or
    ''' maximized form stores its RestoreBounds, so the normal size is kept. The size is stored
    ''' in 96 DPI logical pixels, so it stays right when the window moves between monitors of
    ''' different DPI.
    ''' </summary>
    Public Shared Sub SaveMainFormBounds(form As Form, settings As Models.UserAppSettings)
        If form Is Nothing OrElse settings Is Nothing Then
            Return
        End If

        settings.IsMaximized = (form.WindowState = FormWindowState.Maximized)
        ' For a maximized or minimized window, RestoreBounds holds the normal size, so reopening
        ' restores that size instead of the full screen.
        Dim bounds As Rectangle = If(form.WindowState = FormWindowState.Normal, form.Bounds, form.RestoreBounds)

        If bounds.Width > 0 AndAlso bounds.Height > 0 Then
            Dim scale As Double = GetDpiScale(form)
            settings.HasWindowBounds = True
            ' Position stays in screen pixels, and only the size is converted to 96 DPI logical
            ' pixels. A width of 1530 at 144 DPI is saved as 1020.
            settings.WindowX = bounds.X
            settings.WindowY = bounds.Y
            settings.WindowWidth = Math.Max(320, CInt(bounds.Width / scale))
            settings.WindowHeight = Math.Max(240, CInt(bounds.Height / scale))
            ' Sizes are already normalized, so 96 is always recorded here and restore scales by
            ' current DPI / 96.
            settings.WindowDpi = CInt(BaseDpi)
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved size (96 DPI logical pixels) converted to the current monitor's DPI.
    ''' Form.DeviceDpi is not updated when the window moves, so GetEffectiveDpi reads the
    ''' monitor's real DPI.
    ''' </summary>
    Public Shared Sub RestoreMainFormBounds(form As Form, settings As Models.UserAppSettings, defaultLogicalWidth As Integer, defaultLogicalHeight As Integer)
        If form Is Nothing Then
            Return
        End If

        Dim effectiveDpi As Integer = GetEffectiveDpi(form)
        Dim scale As Double = effectiveDpi / BaseDpi

        Dim minSize As Size = form.MinimumSize

        ' Without Manual, the form's start position setting would override the bounds set below
        ' when the form is shown.
        form.StartPosition = FormStartPosition.Manual

        If settings IsNot Nothing AndAlso settings.HasWindowBounds Then
            ' The saved values are converted by the ratio of the current DPI to the saved DPI, a
            ' continuous value rather than steps such as 150/175/200%.
            Dim savedDpi As Integer = If(settings.WindowDpi >= 72, settings.WindowDpi, CInt(BaseDpi))
            ' A saved DPI under 72 is read as 96. A width of 1020 saved at 96 and shown at 120 DPI
            ' gives a ratio of 1.25 and a width of 1275.
            Dim ratio As Double = effectiveDpi / savedDpi

            Dim width As Integer = ScaleSavedLength(settings.WindowWidth, ratio, minSize.Width)
            Dim height As Integer = ScaleSavedLength(settings.WindowHeight, ratio, minSize.Height)

            Dim candidateBounds As New Rectangle(settings.WindowX, settings.WindowY, width, height)
            ' Size is clamped between the minimum and the work area, and the window is moved fully
            ' onto the screen whose overlap with its top strip is largest.
            form.Bounds = FormLocationAdjustment(candidateBounds, minSize)
        Else
            ' The default size is treated as 96 DPI logical pixels and centered on the primary
            ' work area.
            Dim width As Integer = Math.Max(minSize.Width, CInt(defaultLogicalWidth * scale))
            Dim height As Integer = Math.Max(minSize.Height, CInt(defaultLogicalHeight * scale))
            Dim workArea As Rectangle = Screen.PrimaryScreen.WorkingArea
            width = Math.Min(width, workArea.Width)
            height = Math.Min(height, workArea.Height)
            Dim x As Integer = workArea.Left + Math.Max(0, (workArea.Width - width) \ 2)
            Dim y As Integer = workArea.Top + Math.Max(0, (workArea.Height - height) \ 2)
            form.Bounds = New Rectangle(x, y, width, height)
        End If

        ' Maximizing after Bounds is set keeps the computed rectangle as the size to return to.
        If settings IsNot Nothing AndAlso settings.IsMaximized Then
            form.WindowState = FormWindowState.Maximized
        End If
    End Sub

    ''' <summary>
    ''' Multiplies a length saved at 96 DPI by the conversion ratio, kept between the minimum
    ''' length and Short.MaxValue.
    ''' </summary>
    Private Shared Function ScaleSavedLength(savedValue As Integer, ratio As Double, minValue As Integer) As Integer
        ' For example, 1020 x 1.5 = 1530. NaN or results under minValue return minValue, and
        ' results over 32767 return 32767 unless minValue is larger.
        Dim scaled As Double = Math.Round(savedValue * ratio)
        If Double.IsNaN(scaled) OrElse scaled < minValue Then
            Return minValue
        ElseIf scaled > Short.MaxValue Then
            Return Math.Max(minValue, CInt(Short.MaxValue))
        Else
            Return CInt(scaled)
        End If
    End Function

    ''' <summary>Shrinks and moves the bounds so the window stays on a screen.</summary>
    Public Shared Function FormLocationAdjustment(candidate As Rectangle, minSize As Size) As Rectangle
        Dim best As Screen = FindBestIntersectingScreen(candidate)
        If best IsNot Nothing Then
            Dim wa As Rectangle = best.WorkingArea
            ' The work area wins over minSize when it is smaller, so the window never exceeds that
            ' screen.
            Dim width As Integer = Math.Min(Math.Max(minSize.Width, candidate.Width), wa.Width)
            Dim height As Integer = Math.Min(Math.Max(minSize.Height, candidate.Height), wa.Height)
            ' Left is pulled in from the right edge first and then from the left, so the top-left
            ' corner always stays on the screen.
            Dim x As Integer = Math.Max(wa.Left, Math.Min(candidate.Left, wa.Right - width))
            Dim y As Integer = Math.Max(wa.Top, Math.Min(candidate.Top, wa.Bottom - height))
            Return New Rectangle(x, y, width, height)
        End If

        ' No screen shows enough of the top strip, so the window is centered on the primary work
        ' area.
        Dim pwa As Rectangle = Screen.PrimaryScreen.WorkingArea
        Dim cappedW As Integer = Math.Min(Math.Max(minSize.Width, candidate.Width), pwa.Width)
        Dim cappedH As Integer = Math.Min(Math.Max(minSize.Height, candidate.Height), pwa.Height)
        Dim cx As Integer = pwa.Left + Math.Max(0, (pwa.Width - cappedW) \ 2)
        Dim cy As Integer = pwa.Top + Math.Max(0, (pwa.Height - cappedH) \ 2)
        Return New Rectangle(cx, cy, cappedW, cappedH)
    End Function

    ''' <summary>Places a child form at an offset from its owner, or centered on the screen when there is no owner or it is minimized.</summary>
    Public Shared Sub ApplyChildFormLocation(child As Form, owner As Form, Optional logicalOffsetPx As Integer = DefaultChildOffsetAt96Dpi)
        If child Is Nothing Then
            Return
        End If

        child.StartPosition = FormStartPosition.Manual
        ' The offset is scaled by the child's DPI, not the owner's.
        Dim scaledOffsetPx As Integer = ScaleLogicalPx(child, logicalOffsetPx)

        Dim workingArea As Rectangle
        Dim x As Integer
        Dim y As Integer

        If owner IsNot Nothing AndAlso Not owner.IsDisposed AndAlso owner.WindowState <> FormWindowState.Minimized Then
            workingArea = Screen.FromControl(owner).WorkingArea
            x = owner.Left + scaledOffsetPx
            y = owner.Top + scaledOffsetPx
        Else
            ' A minimized owner gives no useful position, so the child is centered on the owner's
            ' screen.
            workingArea = If(owner IsNot Nothing AndAlso Not owner.IsDisposed, Screen.FromControl(owner).WorkingArea, Screen.PrimaryScreen.WorkingArea)
            x = workingArea.Left + Math.Max(0, (workingArea.Width - child.Width) \ 2)
            y = workingArea.Top + Math.Max(0, (workingArea.Height - child.Height) \ 2)
        End If

        ' Taking the maximum with the work area edge means a child larger than the work area is
        ' pinned to its left or top edge.
        Dim maxLeft As Integer = Math.Max(workingArea.Left, workingArea.Right - child.Width)
        Dim maxTop As Integer = Math.Max(workingArea.Top, workingArea.Bottom - child.Height)
        Dim clampedLeft As Integer = Math.Max(workingArea.Left, Math.Min(x, maxLeft))
        Dim clampedTop As Integer = Math.Max(workingArea.Top, Math.Min(y, maxTop))
        child.Location = New Point(clampedLeft, clampedTop)
    End Sub

    ''' <summary>
    ''' Sizes a DevExpress SimpleButton to fit its text, font and icon, so the text always shows
    ''' in full.
    ''' </summary>
    Public Shared Sub EnsureButtonTextFits(btn As SimpleButton, ownerForm As Form, Optional horizontalPaddingAt96Dpi As Integer = 28, Optional minHeightAt96Dpi As Integer = 28, Optional minWidthAt96Dpi As Integer = 0)
        If btn Is Nothing Then
            Return
        End If

        Dim font As Font
        ' The button's own font is used only when UseFont is set. Otherwise the DevExpress default
        ' font is used, then the control font.
        If btn.Appearance.Options.UseFont AndAlso btn.Appearance.Font IsNot Nothing Then
            font = btn.Appearance.Font
        Else
            font = If(WindowsFormsSettings.DefaultFont, btn.Font)
        End If

        ' NoPrefix makes an ampersand count as a visible character. SingleLine matches one-line
        ' button text.
        Dim textSize As Size = TextRenderer.MeasureText(If(btn.Text, String.Empty), font, New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine)
        Dim iconExtra As Integer = 0

        If btn.ImageOptions.HasSvgImage Then
            ' An SVG without a set size counts as 16 pixels wide, plus an 8 pixel gap, both at 96
            ' DPI.
            Dim svgWidth As Integer = If(btn.ImageOptions.SvgImageSize.Width > 0, btn.ImageOptions.SvgImageSize.Width, 16)
            iconExtra = ScaleLogicalPx(ownerForm, svgWidth + 8)
        End If

        Dim requiredWidth As Integer = textSize.Width + iconExtra + ScaleLogicalPx(ownerForm, horizontalPaddingAt96Dpi)
        Dim requiredHeight As Integer = Math.Max(ScaleLogicalPx(ownerForm, minHeightAt96Dpi), textSize.Height + ScaleLogicalPx(ownerForm, 10))
        Dim minWidth As Integer = If(minWidthAt96Dpi > 0, ScaleLogicalPx(ownerForm, minWidthAt96Dpi), 0)

        Dim calcBestWidth As Integer = 0
        Dim calcBestHeight As Integer = 0
        Try
            ' If CalcBestSize throws, the measurement above is used alone.
            Dim calcSize As Size = btn.CalcBestSize()
            If calcSize.Width > 0 Then
                calcBestWidth = calcSize.Width + ScaleLogicalPx(ownerForm, 10)
            End If
            If calcSize.Height > 0 Then
                calcBestHeight = calcSize.Height + ScaleLogicalPx(ownerForm, 2)
            End If
        Catch
        End Try

        ' The larger of the two measurements wins, and the optional minimum width acts as a floor.
        Dim newWidth As Integer = Math.Max(minWidth, Math.Max(requiredWidth, calcBestWidth))
        Dim newHeight As Integer = Math.Max(requiredHeight, calcBestHeight)

        ' MinimumSize is set as well, so layout cannot shrink the button below the measured size.
        btn.MinimumSize = New Size(newWidth, newHeight)
        btn.Size = New Size(newWidth, newHeight)
    End Sub

    ''' <summary>
    ''' Returns the screen whose work area overlaps most with the top strip of the candidate, or
    ''' Nothing when none overlaps enough.
    ''' </summary>
    Private Shared Function FindBestIntersectingScreen(candidate As Rectangle) As Screen
        ' Max(1, ...) keeps the strip non-empty for zero-size candidates. Only the top 50 pixels
        ' count toward overlap.
        Dim visibleHeader As New Rectangle(candidate.Left, candidate.Top, Math.Max(1, candidate.Width), Math.Min(50, Math.Max(1, candidate.Height)))
        Dim best As Screen = Nothing
        Dim bestArea As Long = 0

        For Each scr As Screen In Screen.AllScreens
            Dim wa As Rectangle = scr.WorkingArea
            Dim overlap As Rectangle = Rectangle.Intersect(wa, visibleHeader)
            ' Overlaps under 80 x 20 are ignored. Among the rest, the largest area wins, and on a
            ' tie the first screen is kept.
            If overlap.Width >= 80 AndAlso overlap.Height >= 20 Then
                ' Multiplying as Long avoids Integer overflow on very large overlaps.
                Dim area As Long = CLng(overlap.Width) * CLng(overlap.Height)
                If area > bestArea Then
                    bestArea = area
                    best = scr
                End If
            End If
        Next

        Return best
    End Function
End Class
End Namespace
