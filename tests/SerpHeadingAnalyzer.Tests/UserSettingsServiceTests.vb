''' <summary>
''' Tests UserSettingsService loading and saving with files in a throwaway folder. Out-of-range or
''' wrongly typed values are clamped or defaulted, and lists are cleaned. A save followed by a load
''' through the LOCALAPPDATA-based default path returns the same settings. The process-wide variable
''' is put back afterwards.
''' </summary>
Public Class UserSettingsServiceTests
    Private Shared Sub InTempFolder(body As Action(Of String))
        ' A new GUID-named folder per call keeps the tests apart, and the Finally deletes it with
        ' its contents even when an assertion fails.
        Dim dir = Path.Combine(Path.GetTempPath(), "shu-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            body(dir)
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub Load_ClampsOutOfRangeValuesAndCleansLists()
        InTempFolder(Sub(dir)
                         Dim file = Path.Combine(dir, "s.json")
                         ' Booleans are given as a string and as a number, integers are out of
                         ' range, and strings stand where a number and where a list belong.
                         IO.File.WriteAllText(file, "{""HasWindowBounds"":""true"",""IsMaximized"":1,""WindowX"":99999,""WindowY"":-99999,""WindowWidth"":-5,""WindowHeight"":""abc""," &
                             """WindowDpi"":2000,""SplitterRatio"":0.9,""LastTopCountIndex"":7,""LastSourceTabIndex"":-1,""LastOutlineFormatIndex"":1,""RequestTimeoutSeconds"":1," &
                             """MaxConcurrency"":99,""RequestIntervalMs"":9000,""LastSaveDirectory"":""/x"",""ExcludedDomains"":["" a.com "",""A.COM"","""",null,""b.com""],""CustomExcludedWords"":""abc""}")
                         Dim s = UserSettingsService.Load(file)
                         Assert.True(s.HasWindowBounds AndAlso s.IsMaximized)
                         ' X and Y are held to 32767 and -32768, width -5 becomes 0, the
                         ' unreadable height falls back to 760, and DPI 2000 is capped at 960.
                         Assert.Equal({32767, -32768, 0, 760, 960}, {s.WindowX, s.WindowY, s.WindowWidth, s.WindowHeight, s.WindowDpi})
                         Assert.Equal(0.7, s.SplitterRatio)
                         ' Top-count 7 gives 1, the default, rather than a cap. Tab -1 gives 0,
                         ' timeout 1 rises to 5, concurrency 99 falls to 8 and interval 9000 falls
                         ' to 5000.
                         Assert.Equal({1, 0, 1, 5, 8, 5000}, {s.LastTopCountIndex, s.LastSourceTabIndex, s.LastOutlineFormatIndex, s.RequestTimeoutSeconds, s.MaxConcurrency, s.RequestIntervalMs})
                         Assert.Equal("/x", s.LastSaveDirectory)
                         ' Entries are trimmed, duplicates that differ only in case are kept once,
                         ' and blank or null entries are dropped.
                         Assert.Equal({"a.com", "b.com"}, s.ExcludedDomains)
                         Assert.Empty(s.CustomExcludedWords)
                         IO.File.WriteAllText(file, "{""WindowDpi"":50,""SplitterRatio"":0.1}")
                         s = UserSettingsService.Load(file)
                         ' DPI 50 becomes 0 instead of rising to a minimum, while ratio 0.1 rises
                         ' to 0.25.
                         Assert.Equal(0, s.WindowDpi)
                         Assert.Equal(0.25, s.SplitterRatio)
                     End Sub)
    End Sub

    <Fact>
    Public Sub SaveAndLoad_RoundTripThroughTheLocalAppDataFile()
        Dim old = Environment.GetEnvironmentVariable("LOCALAPPDATA")
        InTempFolder(Sub(dir)
                         Environment.SetEnvironmentVariable("LOCALAPPDATA", dir)
                         Try
                             Dim file = Path.Combine(dir, "WELDALIA", "SerpHeadingAnalyzer", "settings.json")
                             Assert.Equal(file, UserSettingsService.GetDefaultSettingsFilePath())
                             Dim err = "x"
                             Dim saved As New UserAppSettings With {.HasWindowBounds = True, .WindowX = -20, .WindowY = 30, .WindowWidth = 1200, .WindowHeight = 900,
                                 .WindowDpi = 144, .SplitterRatio = 0.512345, .LastSaveDirectory = "/tmp/a", .LastTopCountIndex = 0, .LastSourceTabIndex = 1,
                                 .LastOutlineFormatIndex = 1, .ExcludeSearchQuery = True, .RequestTimeoutSeconds = 30, .MaxConcurrency = 0, .RequestIntervalMs = 250,
                                 .ExcludedDomains = New List(Of String) From {"a.com"}, .CustomExcludedWords = Nothing}
                             Assert.True(UserSettingsService.TrySave(saved, err))
                             Assert.Equal("", err)
                             ' The file starts with the brace byte, so no byte order mark is
                             ' written before the JSON.
                             Assert.Equal(&H7B, IO.File.ReadAllBytes(file)(0))
                             Dim s = UserSettingsService.Load()
                             Assert.True(s.HasWindowBounds AndAlso s.ExcludeSearchQuery AndAlso Not s.IsMaximized)
                             Assert.Equal({-20, 30, 1200, 900, 144}, {s.WindowX, s.WindowY, s.WindowWidth, s.WindowHeight, s.WindowDpi})
                             ' The ratio keeps four decimals: 0.512345 reads back as 0.5123.
                             Assert.Equal(0.5123, s.SplitterRatio)
                             ' MaxConcurrency 0 reads back as 1, and the Nothing word list reads
                             ' back as empty.
                             Assert.Equal({0, 1, 1, 30, 1, 250}, {s.LastTopCountIndex, s.LastSourceTabIndex, s.LastOutlineFormatIndex, s.RequestTimeoutSeconds, s.MaxConcurrency, s.RequestIntervalMs})
                             Assert.Equal("/tmp/a", s.LastSaveDirectory)
                             Assert.Equal({"a.com"}, s.ExcludedDomains)
                             Assert.Empty(s.CustomExcludedWords)
                             Assert.False(UserSettingsService.TrySave(Nothing, err))
                             ' Saving to the folder path itself fails, and the message names the
                             ' path.
                             Assert.False(UserSettingsService.TrySave(saved, err, dir))
                             Assert.Contains(dir, err)
                         Finally
                             Environment.SetEnvironmentVariable("LOCALAPPDATA", old)
                         End Try
                     End Sub)
    End Sub

    <Fact>
    Public Sub Load_GivesDefaultsForMissingEmptyOrBadFiles()
        InTempFolder(Sub(dir)
                         Dim file = Path.Combine(dir, "s.json")
                         ' On the first pass the new folder has no file yet; the later passes
                         ' leave an empty, broken, array or string file.
                         For Each content In {Nothing, "", "{not json", "[1,2]", """text"""}
                             If content IsNot Nothing Then IO.File.WriteAllText(file, content)
                             Dim s = UserSettingsService.Load(file)
                             Assert.Equal({1020, 760, 1, 15, 4, 0}, {s.WindowWidth, s.WindowHeight, s.LastTopCountIndex, s.RequestTimeoutSeconds, s.MaxConcurrency, s.RequestIntervalMs})
                             Assert.Equal(0.42, s.SplitterRatio)
                             Assert.False(s.HasWindowBounds)
                         Next
                     End Sub)
    End Sub
End Class
