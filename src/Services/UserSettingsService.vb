' Stores UserAppSettings as a JSON object in a settings file under local application data and
' works out a safe startup rectangle for the main window. Load and TrySave clamp most keys to the
' same fixed ranges, so a hand-edited or damaged file cannot push those values out of range. Load
' swallows errors and falls back to defaults, while TrySave returns False and fills errorMessage.
' ComputeSafeWindowBounds converts the saved size from the saved DPI to the current DPI. It keeps
' the window on a screen whose work area overlaps its top strip, and otherwise centers it on the
' primary screen.
Imports System.IO
Imports System.Text
Imports System.Web.Script.Serialization

Imports SerpHeadingAnalyzer.Models

Namespace Services
Public NotInheritable Class UserSettingsService

    Private Sub New()
    End Sub

    Private Const DefaultWindowWidthAt96Dpi As Integer = 1020
    Private Const DefaultWindowHeightAt96Dpi As Integer = 760
    Private Const BaseDpi As Integer = 96
    Private Const MaxSupportedDpi As Integer = 960
    ''' <summary>
    ''' UTF-8 without a byte order mark, used for both reading and writing the file.
    ''' </summary>
    Private Shared ReadOnly Utf8Encoding As New UTF8Encoding(False)

    ''' <summary>
    ''' The LOCALAPPDATA environment variable is tried first, and the special folder lookup is used
    ''' only when that variable is unset or blank.
    ''' </summary>
    Public Shared Function GetDefaultSettingsFilePath() As String
        Dim baseDir As String = Environment.GetEnvironmentVariable("LOCALAPPDATA")
        If String.IsNullOrWhiteSpace(baseDir) Then
            baseDir = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        End If
        Return Path.Combine(baseDir, "WELDALIA", "SerpHeadingAnalyzer", "settings.json")
    End Function

    ''' <summary>
    ''' Each key is read on its own with a default. An exception part way through keeps the fields
    ''' already read and leaves the rest at the constructor's defaults.
    ''' </summary>
    Public Shared Function Load(Optional customFilePath As String = Nothing) As UserAppSettings
        Dim result As New UserAppSettings()
        Dim filePath As String = If(String.IsNullOrWhiteSpace(customFilePath), GetDefaultSettingsFilePath(), customFilePath)
        Try
            If Not File.Exists(filePath) Then
                Return result
            End If

            Dim json As String = File.ReadAllText(filePath, Utf8Encoding)
            If String.IsNullOrWhiteSpace(json) Then
                Return result
            End If

            Dim js As New JavaScriptSerializer()
            ' A top-level JSON array or scalar fails this cast, so it yields default settings just
            ' like a missing file.
            Dim dict = TryCast(js.DeserializeObject(json), Dictionary(Of String, Object))
            If dict Is Nothing Then
                Return result
            End If

            result.HasWindowBounds = ReadBool(dict, "HasWindowBounds", False)
            ' Positions may be negative on monitors left of or above the primary one, so they are
            ' kept within the Short range rather than at zero or more.
            result.WindowX = ClampInt(ReadInt(dict, "WindowX", 0), Short.MinValue, Short.MaxValue)
            result.WindowY = ClampInt(ReadInt(dict, "WindowY", 0), Short.MinValue, Short.MaxValue)
            result.WindowWidth = ClampInt(ReadInt(dict, "WindowWidth", DefaultWindowWidthAt96Dpi), 0, Short.MaxValue)
            result.WindowHeight = ClampInt(ReadInt(dict, "WindowHeight", DefaultWindowHeightAt96Dpi), 0, Short.MaxValue)
            result.IsMaximized = ReadBool(dict, "IsMaximized", False)
            Dim savedDpi As Integer = ReadInt(dict, "WindowDpi", 0)
            ' Any DPI below 72 becomes 0, which ComputeSafeWindowBounds treats as unknown; for
            ' example 50 becomes 0 and 1200 becomes 960.
            result.WindowDpi = If(savedDpi < 72, 0, ClampInt(savedDpi, 0, MaxSupportedDpi))
            ' A stored non-numeric string makes ReadDouble fail and return 0.42, and NaN or
            ' infinity is turned into 0.25 by ClampDouble.
            result.SplitterRatio = ClampDouble(ReadDouble(dict, "SplitterRatio", 0.42), 0.25, 0.7)
            result.LastSaveDirectory = ReadString(dict, "LastSaveDirectory", String.Empty)
            ' These indexes only take the values 0 or 1, so a stored 5 loads as 1 and -3 as 0.
            result.LastTopCountIndex = ClampInt(ReadInt(dict, "LastTopCountIndex", 1), 0, 1)
            result.LastSourceTabIndex = ClampInt(ReadInt(dict, "LastSourceTabIndex", 0), 0, 1)
            result.LastOutlineFormatIndex = ClampInt(ReadInt(dict, "LastOutlineFormatIndex", 0), 0, 1)
            result.ExcludeSearchQuery = ReadBool(dict, "ExcludeSearchQuery", False)
            result.RequestTimeoutSeconds = ClampInt(ReadInt(dict, "RequestTimeoutSeconds", 15), 5, 60)
            result.MaxConcurrency = ClampInt(ReadInt(dict, "MaxConcurrency", 4), 1, 8)
            result.RequestIntervalMs = ClampInt(ReadInt(dict, "RequestIntervalMs", 0), 0, 5000)
            result.ExcludedDomains = ReadStringList(dict, "ExcludedDomains")
            result.CustomExcludedWords = ReadStringList(dict, "CustomExcludedWords")
        Catch
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Null settings give False with an empty errorMessage. Any exception, from creating the
    ''' directory through writing the file, is turned into a message by ErrorMessageHelper.
    ''' </summary>
    Public Shared Function TrySave(settings As UserAppSettings, ByRef errorMessage As String, Optional customFilePath As String = Nothing) As Boolean
        errorMessage = String.Empty
        If settings Is Nothing Then Return False
        Dim filePath As String = If(String.IsNullOrWhiteSpace(customFilePath), GetDefaultSettingsFilePath(), customFilePath)
        Try
            ' For a bare file name GetDirectoryName gives an empty string, so no directory is
            ' created and the path is relative to the current directory.
            Dim dir = Path.GetDirectoryName(filePath)
            If Not String.IsNullOrEmpty(dir) AndAlso Not Directory.Exists(dir) Then
                Directory.CreateDirectory(dir)
            End If

            ' The ratio is rounded to 4 decimals. Null lists are written as empty arrays, and
            ' lists are passed as arrays so they come back as JSON arrays that ReadStringList
            ' accepts.
            Dim dict As New Dictionary(Of String, Object)() From {
                {"HasWindowBounds", settings.HasWindowBounds},
                {"WindowX", settings.WindowX},
                {"WindowY", settings.WindowY},
                {"WindowWidth", settings.WindowWidth},
                {"WindowHeight", settings.WindowHeight},
                {"IsMaximized", settings.IsMaximized},
                {"WindowDpi", ClampInt(settings.WindowDpi, 0, MaxSupportedDpi)},
                {"SplitterRatio", Math.Round(ClampDouble(settings.SplitterRatio, 0.25, 0.7), 4)},
                {"LastSaveDirectory", If(settings.LastSaveDirectory, String.Empty)},
                {"LastTopCountIndex", ClampInt(settings.LastTopCountIndex, 0, 1)},
                {"LastSourceTabIndex", ClampInt(settings.LastSourceTabIndex, 0, 1)},
                {"LastOutlineFormatIndex", ClampInt(settings.LastOutlineFormatIndex, 0, 1)},
                {"ExcludeSearchQuery", settings.ExcludeSearchQuery},
                {"RequestTimeoutSeconds", ClampInt(settings.RequestTimeoutSeconds, 5, 60)},
                {"MaxConcurrency", ClampInt(settings.MaxConcurrency, 1, 8)},
                {"RequestIntervalMs", ClampInt(settings.RequestIntervalMs, 0, 5000)},
                {"ExcludedDomains", If(settings.ExcludedDomains, New List(Of String)()).ToArray()},
                {"CustomExcludedWords", If(settings.CustomExcludedWords, New List(Of String)()).ToArray()}
            }

            Dim js As New JavaScriptSerializer()
            Dim json As String = js.Serialize(dict)
            ' The whole file is overwritten in one call.
            File.WriteAllText(filePath, json, Utf8Encoding)
            Return True
        Catch ex As Exception
            errorMessage = ErrorMessageHelper.BuildFileSaveErrorMessage(filePath, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' lastDirectory is returned only if it exists now; otherwise Documents, and failing that the
    ''' Desktop path, which is returned without an existence check.
    ''' </summary>
    Public Shared Function ResolveInitialSaveDirectory(lastDirectory As String) As String
        Try
            If Not String.IsNullOrWhiteSpace(lastDirectory) AndAlso Directory.Exists(lastDirectory) Then
                Return lastDirectory
            End If
        Catch
        End Try
        Dim docs As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        If Not String.IsNullOrEmpty(docs) AndAlso Directory.Exists(docs) Then
            Return docs
        End If
        Return Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
    End Function

    ''' <summary>
    ''' Example: a saved width of 1000 at 96 DPI on a 144 DPI monitor becomes 1500, and the form's
    ''' minimum size then applies. Saved bounds on a matching screen are capped to that work area
    ''' and slid inside it. All other bounds are centered on the primary work area.
    ''' </summary>
    Public Shared Function ComputeSafeWindowBounds(saved As UserAppSettings, minSize As Size, currentDpi As Integer) As Rectangle
        Dim workArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        Dim effectiveDpi As Integer = If(currentDpi > 0, currentDpi, BaseDpi)
        Dim width As Integer = ScaleByDpi(DefaultWindowWidthAt96Dpi, effectiveDpi, BaseDpi)
        Dim height As Integer = ScaleByDpi(DefaultWindowHeightAt96Dpi, effectiveDpi, BaseDpi)

        If saved IsNot Nothing AndAlso saved.HasWindowBounds Then
            ' A saved DPI of 0 is mapped to the current DPI, so ScaleByDpi leaves the saved size
            ' unchanged.
            Dim savedDpi As Integer = If(saved.WindowDpi > 0, saved.WindowDpi, effectiveDpi)
            width = ScaleByDpi(saved.WindowWidth, effectiveDpi, savedDpi)
            height = ScaleByDpi(saved.WindowHeight, effectiveDpi, savedDpi)
        End If
        width = Math.Max(minSize.Width, width)
        height = Math.Max(minSize.Height, height)

        If saved IsNot Nothing AndAlso saved.HasWindowBounds Then
            Dim candidate As New Rectangle(saved.WindowX, saved.WindowY, width, height)
            Dim targetScreen As Screen = FindIntersectingScreen(candidate)
            If targetScreen IsNot Nothing Then
                Dim wa As Rectangle = targetScreen.WorkingArea
                Dim w As Integer = Math.Min(width, wa.Width)
                Dim h As Integer = Math.Min(height, wa.Height)
                Dim x As Integer = Math.Max(wa.Left, Math.Min(candidate.Left, wa.Right - w))
                Dim y As Integer = Math.Max(wa.Top, Math.Min(candidate.Top, wa.Bottom - h))
                Return New Rectangle(x, y, w, h)
            End If
        End If

        ' Keeps a 40 pixel total margin unless the minimum size needs more. For example, with a
        ' 1920x1040 work area a height of 1140 becomes 1000, and the later caps stop it exceeding
        ' the work area itself.
        Dim cw As Integer = Math.Min(width, Math.Max(minSize.Width, workArea.Width - 40))
        Dim ch As Integer = Math.Min(height, Math.Max(minSize.Height, workArea.Height - 40))
        cw = Math.Min(cw, workArea.Width)
        ch = Math.Min(ch, workArea.Height)
        Dim cx As Integer = workArea.Left + Math.Max(0, (workArea.Width - cw) \ 2)
        Dim cy As Integer = workArea.Top + Math.Max(0, (workArea.Height - ch) \ 2)
        Return New Rectangle(cx, cy, cw, ch)
    End Function

    ''' <summary>
    ''' Returns the value unchanged when either DPI is not positive or both are equal. Otherwise it
    ''' rounds and clamps to 0..Short.MaxValue; for example 760 from 96 to 120 DPI gives 950.
    ''' </summary>
    Private Shared Function ScaleByDpi(value As Integer, toDpi As Integer, fromDpi As Integer) As Integer
        If fromDpi <= 0 OrElse toDpi <= 0 OrElse fromDpi = toDpi Then Return value
        Dim scaled As Double = Math.Round(CDbl(value) * CDbl(toDpi) / fromDpi)
        Return CInt(Math.Max(0.0, Math.Min(CDbl(Short.MaxValue), scaled)))
    End Function

    ''' <summary>
    ''' Returns the first screen in AllScreens order, not the best one, whose work area overlaps the
    ''' candidate's top 50 pixel strip by at least 100 by 24 pixels. A zero-height candidate gives
    ''' an empty strip and so no match.
    ''' </summary>
    Private Shared Function FindIntersectingScreen(candidate As Rectangle) As Screen
        Dim visibleHeader As New Rectangle(candidate.Left, candidate.Top, candidate.Width, Math.Min(50, candidate.Height))
        For Each scr As Screen In Screen.AllScreens
            Dim wa As Rectangle = scr.WorkingArea
            Dim overlap As Rectangle = Rectangle.Intersect(wa, visibleHeader)
            If overlap.Width >= 100 AndAlso overlap.Height >= 24 Then
                Return scr
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A missing key, a null value, or a failed conversion such as overflow or a non-numeric string
    ''' all give defaultVal. A fractional number is rounded by Convert.ToInt32 rather than
    ''' truncated.
    ''' </summary>
    Private Shared Function ReadInt(dict As Dictionary(Of String, Object), key As String, defaultVal As Integer) As Integer
        Dim val As Object = Nothing
        If dict.TryGetValue(key, val) AndAlso val IsNot Nothing Then
            Try
                Return Convert.ToInt32(val)
            Catch
            End Try
        End If
        Return defaultVal
    End Function

    Private Shared Function ReadDouble(dict As Dictionary(Of String, Object), key As String, defaultVal As Double) As Double
        Dim val As Object = Nothing
        If dict.TryGetValue(key, val) AndAlso val IsNot Nothing Then
            Try
                Return Convert.ToDouble(val)
            Catch
            End Try
        End If
        Return defaultVal
    End Function

    ''' <summary>
    ''' Convert.ToBoolean also accepts the strings "true" or "false" in any case and numbers, where
    ''' any non-zero value counts as True.
    ''' </summary>
    Private Shared Function ReadBool(dict As Dictionary(Of String, Object), key As String, defaultVal As Boolean) As Boolean
        Dim val As Object = Nothing
        If dict.TryGetValue(key, val) AndAlso val IsNot Nothing Then
            Try
                Return Convert.ToBoolean(val)
            Catch
            End Try
        End If
        Return defaultVal
    End Function

    ''' <summary>
    ''' No Try is needed here, since Convert.ToString turns any non-null object into text.
    ''' </summary>
    Private Shared Function ReadString(dict As Dictionary(Of String, Object), key As String, defaultVal As String) As String
        Dim val As Object = Nothing
        If dict.TryGetValue(key, val) AndAlso val IsNot Nothing Then
            Return Convert.ToString(val)
        End If
        Return defaultVal
    End Function

    ''' <summary>
    ''' Items are trimmed, and empty ones are dropped. Duplicates are removed ignoring case, keeping
    ''' the first spelling and the order, so ["a.com", " A.com ", ""] gives ["a.com"].
    ''' </summary>
    Private Shared Function ReadStringList(dict As Dictionary(Of String, Object), key As String) As List(Of String)
        Dim result As New List(Of String)()
        Dim val As Object = Nothing
        If Not dict.TryGetValue(key, val) OrElse val Is Nothing Then Return result
        Dim enumerable = TryCast(val, System.Collections.IEnumerable)
        ' A lone string is rejected even though it is enumerable, because it would otherwise be
        ' split into single characters.
        If enumerable Is Nothing OrElse TypeOf val Is String Then Return result
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each item In enumerable
            If item Is Nothing Then Continue For
            Dim s As String = Convert.ToString(item).Trim()
            If s.Length = 0 Then Continue For
            If seen.Add(s) Then result.Add(s)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Expects minVal to be no greater than maxVal; otherwise the first check wins.
    ''' </summary>
    Private Shared Function ClampInt(value As Integer, minVal As Integer, maxVal As Integer) As Integer
        If value < minVal Then Return minVal
        If value > maxVal Then Return maxVal
        Return value
    End Function

    Private Shared Function ClampDouble(value As Double, minVal As Double, maxVal As Double) As Double
        ' Both infinities map to minVal, so positive infinity becomes the minimum, not the
        ' maximum.
        If Double.IsNaN(value) OrElse Double.IsInfinity(value) Then Return minVal
        If value < minVal Then Return minVal
        If value > maxVal Then Return maxVal
        Return value
    End Function

End Class
End Namespace
