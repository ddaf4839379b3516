Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList.Nodes

''' <summary>The word ranking of a pasted-list run, from its tab bar, its context menu and the menus.</summary>
Public Class WordRankingJobsTests
    <Fact>
    Public Sub Ranking_KeywordBox_ContextMenu_SearchInTree_ExcludeAndReset()
        UiThread.RunTask(Async Function()
                             ' TestSite serves the three pages of the pasted-list run. The keyword
                             ' is set before the run, so the check box below has a query to drop.
                             Using site = TestSite.Start(), app = Await AppWindow.OpenAsync()
                                 app.Get(Of TextEdit)("txtKeyword").Text = "コーヒー"
                                 Await app.AnalyzePastedAsync(site.Url("/a"), site.Url("/b"), site.Url("/c"))
                                 app.Click("bbiShowTabWordFreq")
                                 Dim grid = app.Inner(Of DataGridView)("gridWordFreq")
                                 ' Before the box is ticked, the keyword itself ranks among the
                                 ' words.
                                 Assert.Contains("コーヒー", app.RankedWords())

                                 ' The tab bar's check box drops the keyword typed in txtKeyword.
                                 Dim box = AppWindow.FindControl(Of CheckBox)(app.Form, Function(c) c.Text = "検索キーワード自体を除外する")
                                 ' A real mouse click eight pixels in from the left edge and
                                 ' halfway down, so the tick goes through the control's own click
                                 ' handling.
                                 AppWindow.MouseClick(box, MouseButtons.Left, New Point(8, box.Height \ 2))
                                 Assert.True(box.Checked)
                                 Assert.DoesNotContain("コーヒー", app.RankedWords())

                                 RightClickRow(app, grid, "温度")
                                 app.Click("bbiCtxWordCopyWord")
                                 Assert.Equal("温度", Clipboard.GetText())
                                 RightClickRow(app, grid, "温度")
                                 app.Click("bbiCtxWordCopyTop20")
                                 ' Top 20 copies the first twenty ranked words joined by comma and
                                 ' space, whichever row was right-clicked.
                                 Assert.Equal(String.Join(", ", app.RankedWords().Take(20)), Clipboard.GetText())

                                 ' Search in tree: the heading tab comes up with only the headings holding the word (and their parents).
                                 RightClickRow(app, grid, "温度")
                                 app.Click("bbiCtxWordSearchInTree")
                                 Assert.Same(app.Get(Of Object)("pageHeadings"), app.Get(Of DevExpress.XtraTab.XtraTabControl)("tabResults").SelectedTabPage)
                                 ' Only leaves are counted, since parents stay to hold their
                                 ' matching children; three headings contain the word.
                                 Dim leaves = ShownLeaves(app.Inner(Of TreeView)("treeHeadings").Nodes)
                                 Assert.Equal(3, leaves.Count)
                                 ' Each tree node's Tag carries a TreeListNode, and its
                                 ' HeadingText is what must hold the word.
                                 Assert.All(leaves, Sub(n) Assert.Contains("温度", CStr(CType(n.Tag, TreeListNode).GetValue("HeadingText"))))

                                 ' Exclude: ranking and outline recomputed; the tab bar offers the reset, which brings the word back.
                                 app.Click("bbiShowTabWordFreq")
                                 Dim outline = app.Get(Of MemoEdit)("txtOutlineDraft")
                                 ' The outline draft writes ranked words in backticks, so it shows
                                 ' whether the exclusion reached the outline as well as the grid.
                                 Assert.Contains("`温度`", outline.Text)
                                 RightClickRow(app, grid, "温度")
                                 app.Click("bbiCtxWordExclude")
                                 Assert.DoesNotContain("温度", app.RankedWords())
                                 Assert.DoesNotContain("`温度`", outline.Text)
                                 ' The reset item must have exactly one link under "Main", and a
                                 ' nonzero width shows it really takes space in the bar.
                                 Dim reset = app.LinkFields(Of ToolStripItem)("bbiTabResetExcludedWords", "Main").Single()
                                 Assert.True(reset.Visible AndAlso reset.Bounds.Width > 0, "The reset button is not shown.")
                                 ' The caption counts the excluded words, one here.
                                 Assert.Equal("除外語をリセット (1件)", reset.Text)
                                 app.Click("bbiTabResetExcludedWords")
                                 Assert.Contains("温度", app.RankedWords())
                                 Assert.Contains("`温度`", outline.Text)
                                 ' With nothing excluded, the reset item hides again.
                                 Assert.False(reset.Visible)
                             End Using
                         End Function)
    End Sub

    <Fact>
    Public Sub Ranking_CopiedAsTsv_SavedAsCsv_ExclusionsKeptInSettingsForTheNextStart()
        UiThread.RunTask(Async Function()
                             ' This folder holds the settings both windows share, so the second
                             ' start sees the first one's exclusion.
                             Dim appData = AppWindow.NewTempFolder()
                             Using site = TestSite.Start()
                                 Using app = Await AppWindow.OpenAsync(appData)
                                     Await app.AnalyzePastedAsync(site.Url("/a"), site.Url("/b"), site.Url("/c"))
                                     app.Click("bbiShowTabWordFreq")
                                     Dim grid = app.Inner(Of DataGridView)("gridWordFreq")
                                     RightClickRow(app, grid, "温度")
                                     app.Click("bbiCtxWordExclude")
                                     ' The ranking is taken after the exclusion, so both exports
                                     ' below must already omit the word.
                                     Dim words = app.RankedWords()

                                     app.Click("bbiCopyWordsTsv")
                                     ' TrimEnd drops the final line break before the split on LF.
                                     ' Any CR left at a line's end is stripped where the lines are
                                     ' compared with the CSV.
                                     Dim tsv = Clipboard.GetText().TrimEnd().Split(ControlChars.Lf)
                                     ' One header line plus one line per ranked word.
                                     Assert.Equal(words.Count + 1, tsv.Length)
                                     ' Column 1 of each data line is the word, in ranking order.
                                     Assert.Equal(words, tsv.Skip(1).Select(Function(l) l.Split(ControlChars.Tab)(1).Trim()))

                                     Dim target = Await app.SaveThroughDialogAsync("bbiExportWordsCsv", "words.csv")
                                     Dim csv = File.ReadAllBytes(target)
                                     ' The CSV starts with the UTF-8 byte order mark, which
                                     ' ReadAllLines then consumes.
                                     Assert.Equal(New Byte() {&HEF, &HBB, &HBF}, csv.Take(3).ToArray())
                                     ' The CSV has the TSV's lines, with tabs turned into commas.
                                     Assert.Equal(tsv.Select(Function(l) l.TrimEnd(ControlChars.Cr).Replace(ControlChars.Tab, ","c)),
                                                  File.ReadAllLines(target))
                                     ' Closing the form directly, not through the exit item, still
                                     ' writes the exclusion to the settings.
                                     app.Form.Close()
                                 End Using
                                 Assert.Equal({"温度"}, UserSettingsService.Load(Nothing).CustomExcludedWords)

                                 ' A new run on the same pages applies the saved exclusion without
                                 ' any click, and the reset item counts it.
                                 Using app = Await AppWindow.OpenAsync(appData)
                                     Await app.AnalyzePastedAsync(site.Url("/a"), site.Url("/b"), site.Url("/c"))
                                     app.Click("bbiShowTabWordFreq")
                                     Assert.DoesNotContain("温度", app.RankedWords())
                                     Assert.Equal("除外語をリセット (1件)", app.LinkFields(Of ToolStripItem)("bbiTabResetExcludedWords", "Main").Single().Text)
                                 End Using
                             End Using
                         End Function)
    End Sub

    ''' <summary>Right-clicks the row of a word, as X delivers the click to the grid, and checks that the word menu opened.</summary>
    Private Shared Sub RightClickRow(app As AppWindow, grid As DataGridView, word As String)
        ' Row index is the word's position in RankedWords, so the grid's rows must be in ranking
        ' order for the click to land on the word.
        Dim cell = grid.GetCellDisplayRectangle(1, app.RankedWords().IndexOf(word), False)
        ' Ten pixels into the cell, vertically centred.
        AppWindow.MouseClick(grid, MouseButtons.Right, New Point(cell.Left + 10, cell.Top + cell.Height \ 2))
        Assert.True(app.MenuShown("popupWordFreq"), "The word menu did not open.")
    End Sub

    Private Shared Function ShownLeaves(nodes As TreeNodeCollection) As List(Of TreeNode)
        ' Recurses so every node without children is returned, and a parent adds only its leaves.
        Return nodes.Cast(Of TreeNode)().SelectMany(Function(n) If(n.Nodes.Count = 0, {n}.ToList(), ShownLeaves(n.Nodes))).ToList()
    End Function
End Class
