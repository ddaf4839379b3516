''' <summary>The comparison table after a pasted-list run over the test site (a 404 page failing).</summary>
Public Class ComparisonTableJobsTests
    ''' <summary>
    ''' The pasted-list run of /a and /gone leaves two rows: the successful page first and the
    ''' failed 404 page second, which the detail captions below confirm as rank 1 and rank 2.
    ''' </summary>
    <Fact>
    Public Sub ComparisonTable_RowColours_SiteDetail_OpenAndCopy()
        UiThread.RunTask(Async Function()
                             ' Both the test site and the window are disposed when the Using ends,
                             ' even when an assertion throws, so the window with its temporary
                             ' LOCALAPPDATA is closed after every run.
                             Using site = TestSite.Start(), app = Await AppWindow.OpenAsync()
                                 Await app.AnalyzePastedAsync(site.Url("/a"), site.Url("/gone"))
                                 Dim grid = app.Inner(Of DataGridView)("gridComparison")
                                 Assert.Equal(2, grid.Rows.Count)

                                 ' The colours the cells are painted with.
                                 Dim painted As New Dictionary(Of String, Color)()
                                 ' Each CellFormatting call records the back colour under a
                                 ' "row/column" key; for example, row 1's status cell becomes
                                 ' "1/StatusText". A later call for the same cell overwrites the
                                 ' earlier one, so the dictionary keeps the last colour painted.
                                 AddHandler grid.CellFormatting, Sub(s, e) painted($"{e.RowIndex}/{grid.Columns(e.ColumnIndex).Name}") = e.CellStyle.BackColor
                                 ' Refresh repaints at once, which raises CellFormatting for the
                                 ' displayed cells before the assertions read the dictionary.
                                 grid.Refresh()
                                 Assert.Equal(Color.FromArgb(240, 253, 250), painted("0/StatusText"))
                                 Assert.Equal(Color.FromArgb(254, 242, 242), painted("1/StatusText"))
                                 Dim failedRow = painted.Where(Function(p) p.Key.StartsWith("1/")).Select(Function(p) p.Value).ToList()
                                 ' More than three formatted cells in row 1, all in the failure
                                 ' colour, shows that the colour covers the whole failed row and
                                 ' not only its status cell.
                                 Assert.True(failedRow.Count > 3 AndAlso failedRow.All(Function(c) c = Color.FromArgb(254, 242, 242)))

                                 ' The context menu acts on the row right-clicked: the failed row's detail, and no headings to copy.
                                 AppWindow.MouseClick(grid, MouseButtons.Right, CellCentre(grid, 1))
                                 ' The right-click made row 1 the row the context menu acts on, so
                                 ' the detail item opens the rank-2 dialog, and CloseWithTitle
                                 ' hands back its caption.
                                 Assert.StartsWith("サイト解析詳細 - 2位", Await app.ClickAndAnswerAsync("bbiCtxCompShowDetail", AddressOf CloseWithTitle))
                                 Assert.False(app.Get(Of DevExpress.XtraBars.BarItem)("bbiCtxCompCopySiteHeadingsMd").Enabled)

                                 ' A double-click on a row (under the mouse) opens its detail.
                                 Dim at = CellCentre(grid, 0)
                                 ' The screen cursor is put on the same cell the messages point
                                 ' at, so the grid finds row 0 whichever of the two positions it
                                 ' reads.
                                 Cursor.Position = grid.PointToScreen(at)
                                 ' The watcher starts before the double-click because a modally
                                 ' shown detail would keep MouseClick from returning until it
                                 ' closed. Its timer keeps ticking inside that dialog's loop.
                                 Dim detail = AppWindow.AnswerNextWindow(AddressOf CloseWithTitle)
                                 ' With clicks = 2, MouseClick sends down and up, then the
                                 ' double-click message and up again.
                                 AppWindow.MouseClick(grid, MouseButtons.Left, at, 2)
                                 Assert.StartsWith("サイト解析詳細 - 1位", Await detail)

                                 ' Right-clicking row 0 makes the successful /a page the target of
                                 ' the copy and open items that follow.
                                 AppWindow.MouseClick(grid, MouseButtons.Right, at)
                                 app.Click("bbiCtxCompCopyUrl")
                                 Assert.Equal(site.Url("/a"), Clipboard.GetText())
                                 app.Click("bbiCtxCompCopyTitle")
                                 Assert.Equal("コーヒーの淹れ方入門", Clipboard.GetText())
                                 app.Click("bbiCtxCompCopySiteHeadingsMd")
                                 Assert.StartsWith("## 1位：コーヒーの淹れ方入門", Clipboard.GetText())
                                 Assert.Contains("  - [H2] お湯の温度と蒸らし", Clipboard.GetText())

                                 ' UrlsOpenedBy expects one URL by default, so this checks that
                                 ' the open item hands exactly /a to the system opener.
                                 Assert.Equal({site.Url("/a")}, AppWindow.UrlsOpenedBy(Sub() app.Click("bbiCtxCompOpenUrl")))
                             End Using
                         End Function)
    End Sub

    ''' <summary>
    ''' Pasting /a, /b and /gone gives two successes out of three, which the summary badge reports.
    ''' </summary>
    <Fact>
    Public Sub ComparisonTable_ExcludeAndRestoreSite_CopyTsv_SaveCsv()
        UiThread.RunTask(Async Function()
                             Using site = TestSite.Start(), app = Await AppWindow.OpenAsync()
                                 Await app.AnalyzePastedAsync(site.Url("/a"), site.Url("/b"), site.Url("/gone"))
                                 Dim grid = app.Inner(Of DataGridView)("gridComparison")
                                 Dim outline = app.Get(Of DevExpress.XtraEditors.MemoEdit)("txtOutlineDraft")
                                 Dim badge = app.Get(Of DevExpress.XtraBars.BarStaticItem)("bsiSummaryBadge")
                                 Assert.Equal("解析結果：成功 2 / 3件", badge.Caption)
                                 Assert.Contains("ハンドドリップ", app.RankedWords())
                                 Assert.Contains("ハンドドリップ", outline.Text)

                                 ' Excluding /a (only it speaks of ハンドドリップ) recomputes every tab.
                                 AppWindow.MouseClick(grid, MouseButtons.Right, CellCentre(grid, 0))
                                 ' Excluding /a removes its row, so 3 rows become 2, and the badge
                                 ' becomes 1 success of 2 because /a was one of the two successes.
                                 app.Click("bbiCtxCompExcludeSite")
                                 Assert.Equal(2, grid.Rows.Count)
                                 Assert.Equal("解析結果：成功 1 / 2件", badge.Caption)
                                 Assert.DoesNotContain("ハンドドリップ", app.RankedWords())
                                 Assert.DoesNotContain("ハンドドリップ", outline.Text)

                                 ' Restoring brings back all three rows and the first counts.
                                 app.Click("bbiTabRestoreExcludedSites")
                                 Assert.Equal(3, grid.Rows.Count)
                                 Assert.Equal("解析結果：成功 2 / 3件", badge.Caption)
                                 Assert.Contains("ハンドドリップ", app.RankedWords())

                                 app.Click("bbiCopyComparisonTsv")
                                 ' Splitting on CRLF and LF with empty entries dropped makes the
                                 ' count independent of line endings and of a trailing newline.
                                 ' One header plus three rows gives 4.
                                 Dim tsv = Clipboard.GetText().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                                 Assert.Equal(4, tsv.Length)
                                 Assert.StartsWith("順位" & vbTab & "状態" & vbTab & "タイトル", tsv(0))
                                 Assert.StartsWith("1" & vbTab & "成功" & vbTab & "コーヒーの淹れ方入門", tsv(1))

                                 ' The file is saved through the save dialog into the test's
                                 ' AppData folder as 比較.csv, and the helper also closes the
                                 ' completion box.
                                 Dim csv = File.ReadAllBytes(Await app.SaveThroughDialogAsync("bbiExportComparisonCsv", "比較.csv"))
                                 ' The CSV starts with the three-byte UTF-8 byte order mark, which
                                 ' the decoding below skips.
                                 Assert.Equal(New Byte() {&HEF, &HBB, &HBF}, csv.Take(3).ToArray())
                                 Dim lines = Text.Encoding.UTF8.GetString(csv, 3, csv.Length - 3).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                                 ' The first fields are compared line by line, so the CSV holds
                                 ' the same header and the same ranks, in the same order, as the
                                 ' TSV.
                                 Assert.Equal(tsv.Select(Function(l) l.Split(vbTab(0))(0)), lines.Select(Function(l) l.Split(","c)(0)))
                             End Using
                         End Function)
    End Sub

    ''' <summary>
    ''' Gives the centre of the cell in column 1 of the row, in grid client coordinates as
    ''' MouseClick takes them. For example, a cell at (100, 22) sized 80×22 gives (140, 33).
    ''' GetCellDisplayRectangle returns an empty rectangle for a cell that is not displayed.
    ''' </summary>
    Private Shared Function CellCentre(grid As DataGridView, row As Integer) As Point
        Dim r = grid.GetCellDisplayRectangle(1, row, False)
        Return New Point(r.X + r.Width \ 2, r.Y + r.Height \ 2)
    End Function

    ''' <summary>
    ''' Used as an AnswerNextWindow answer: the window is closed and its caption becomes the task's
    ''' result.
    ''' </summary>
    Private Shared Function CloseWithTitle(f As Form) As String
        f.Close()
        Return f.Text
    End Function
End Class
