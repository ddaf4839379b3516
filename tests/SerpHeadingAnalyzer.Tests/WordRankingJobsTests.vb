Imports System.Reflection
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList.Nodes

''' <summary>Job 9: the word ranking of a pasted-list run, from its tab bar, its context menu and the menus.</summary>
Public Class WordRankingJobsTests
    <Fact>
    Public Sub Ranking_KeywordBox_ContextMenu_SearchInTree_ExcludeAndReset()
        UiThread.RunTask(Async Function()
                             Using site = TestSite.Start(), app = Await AppWindow.OpenAsync()
                                 app.Get(Of TextEdit)("txtKeyword").Text = "コーヒー"
                                 Await app.AnalyzePastedAsync(site.Url("/a"), site.Url("/b"), site.Url("/c"))
                                 app.Click("bbiShowTabWordFreq")
                                 Dim grid = WordGrid(app)
                                 Assert.Contains("コーヒー", WordsOf(grid))

                                 ' The tab bar's check box drops the keyword typed in txtKeyword.
                                 Dim box = Find(Of CheckBox)(app.Form, Function(c) c.Text = "検索キーワード自体を除外する")
                                 Press(box, New Point(8, box.Height \ 2), &H201)
                                 Assert.True(box.Checked)
                                 Assert.DoesNotContain("コーヒー", WordsOf(grid))

                                 RightClickRow(app, grid, "温度")
                                 app.Click("bbiCtxWordCopyWord")
                                 Assert.Equal("温度", Clipboard.GetText())
                                 RightClickRow(app, grid, "温度")
                                 app.Click("bbiCtxWordCopyTop20")
                                 Assert.Equal(String.Join(", ", WordsOf(grid).Take(20)), Clipboard.GetText())

                                 ' Search in tree: the heading tab comes up with only the headings holding the word (and their parents).
                                 RightClickRow(app, grid, "温度")
                                 app.Click("bbiCtxWordSearchInTree")
                                 Assert.Same(app.Get(Of Object)("pageHeadings"), app.Get(Of DevExpress.XtraTab.XtraTabControl)("tabResults").SelectedTabPage)
                                 Dim leaves = ShownLeaves(app.Get(Of Control)("treeHeadings").Controls.OfType(Of TreeView)().First().Nodes)
                                 Assert.Equal(3, leaves.Count)
                                 Assert.All(leaves, Sub(n) Assert.Contains("温度", CStr(CType(n.Tag, TreeListNode).GetValue("HeadingText"))))

                                 ' Exclude: ranking and outline recomputed; the tab bar offers the reset, which brings the word back.
                                 app.Click("bbiShowTabWordFreq")
                                 Dim outline = app.Get(Of MemoEdit)("txtOutlineDraft")
                                 Assert.Contains("`温度`", outline.Text)
                                 RightClickRow(app, grid, "温度")
                                 app.Click("bbiCtxWordExclude")
                                 Assert.DoesNotContain("温度", WordsOf(grid))
                                 Assert.DoesNotContain("`温度`", outline.Text)
                                 Dim reset = Place(app.Get(Of BarItem)("bbiTabResetExcludedWords"))
                                 Assert.True(reset.Visible AndAlso reset.Bounds.Width > 0, "The reset button is not shown.")
                                 Assert.Equal("除外語をリセット (1件)", reset.Text)
                                 app.Click("bbiTabResetExcludedWords")
                                 Assert.Contains("温度", WordsOf(grid))
                                 Assert.Contains("`温度`", outline.Text)
                                 Assert.False(reset.Visible)
                             End Using
                         End Function)
    End Sub

    <Fact>
    Public Sub Ranking_CopiedAsTsv_SavedAsCsv_ExclusionsKeptInSettingsForTheNextStart()
        UiThread.RunTask(Async Function()
                             Dim appData = AppWindow.NewTempFolder()
                             Using site = TestSite.Start()
                                 Using app = Await AppWindow.OpenAsync(appData)
                                     Await app.AnalyzePastedAsync(site.Url("/a"), site.Url("/b"), site.Url("/c"))
                                     app.Click("bbiShowTabWordFreq")
                                     Dim grid = WordGrid(app)
                                     RightClickRow(app, grid, "温度")
                                     app.Click("bbiCtxWordExclude")
                                     Dim words = WordsOf(grid)

                                     app.Click("bbiCopyWordsTsv")
                                     Dim tsv = Clipboard.GetText().TrimEnd().Split(ControlChars.Lf)
                                     Assert.Equal(words.Count + 1, tsv.Length)
                                     Assert.Equal(words, tsv.Skip(1).Select(Function(l) l.Split(ControlChars.Tab)(1).Trim()))

                                     Dim target = Path.Combine(appData, "words.csv")
                                     Dim done As Task(Of String) = Nothing
                                     Dim saved = AppWindow.AnswerNextWindow(Function(f)
                                                                                done = AppWindow.AnswerNextWindow(AddressOf AppWindow.CloseMessageBox)
                                                                                Return AppWindow.SaveAs(f, target)
                                                                            End Function)
                                     app.Click("bbiExportWordsCsv")
                                     Await saved
                                     Assert.StartsWith("保存完了", Await done)
                                     Dim csv = File.ReadAllBytes(target)
                                     Assert.Equal(New Byte() {&HEF, &HBB, &HBF}, csv.Take(3).ToArray())
                                     Assert.Equal(tsv.Select(Function(l) l.TrimEnd(ControlChars.Cr).Replace(ControlChars.Tab, ","c)),
                                                  File.ReadAllLines(target))
                                     app.Form.Close()
                                 End Using
                                 Assert.Equal({"温度"}, UserSettingsService.Load(Nothing).CustomExcludedWords)

                                 Using app = Await AppWindow.OpenAsync(appData)
                                     Await app.AnalyzePastedAsync(site.Url("/a"), site.Url("/b"), site.Url("/c"))
                                     app.Click("bbiShowTabWordFreq")
                                     Assert.DoesNotContain("温度", WordsOf(WordGrid(app)))
                                     Assert.Equal("除外語をリセット (1件)", Place(app.Get(Of BarItem)("bbiTabResetExcludedWords")).Text)
                                 End Using
                             End Using
                         End Function)
    End Sub

    Private Const Members As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

    Private Shared Function WordGrid(app As AppWindow) As DataGridView
        Return app.Get(Of Control)("gridWordFreq").Controls.OfType(Of DataGridView)().First()
    End Function

    Private Shared Function WordsOf(grid As DataGridView) As List(Of String)
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("Word").Value)).ToList()
    End Function

    ''' <summary>Right-clicks the row of a word, as X delivers the click to the grid, and checks that the word menu opened.</summary>
    Private Shared Sub RightClickRow(app As AppWindow, grid As DataGridView, word As String)
        Dim cell = grid.GetCellDisplayRectangle(1, WordsOf(grid).IndexOf(word), False)
        Press(grid, New Point(cell.Left + 10, cell.Top + cell.Height \ 2), &H204)
        Dim menu = CType(GetType(PopupMenu).GetField("_strip", Members).GetValue(app.Get(Of PopupMenu)("popupWordFreq")), ContextMenuStrip)
        Assert.True(menu.Visible, "The word menu did not open.")
    End Sub

    ''' <summary>A click as X delivers it: the button-down message (&amp;H201 left, &amp;H204 right), then the button-up one.</summary>
    Private Shared Sub Press(target As Control, at As Point, down As Integer)
        Dim wndProc = GetType(Control).GetMethod("WndProc", Members)
        Dim lParam = New IntPtr((at.Y << 16) Or at.X)
        wndProc.Invoke(target, {Message.Create(target.Handle, down, New IntPtr(If(down = &H201, 1, 2)), lParam)})
        wndProc.Invoke(target, {Message.Create(target.Handle, down + 1, IntPtr.Zero, lParam)})
    End Sub

    ''' <summary>The ToolStrip item that shows a bar item in its (only) place.</summary>
    Private Shared Function Place(item As BarItem) As ToolStripItem
        Dim link = CType(GetType(BarItem).GetField("Links", Members).GetValue(item), IEnumerable(Of BarItemLink)).Single()
        Return CType(GetType(BarItemLink).GetField("Main", Members).GetValue(link), ToolStripItem)
    End Function

    Private Shared Function Find(Of T As Control)(root As Control, match As Func(Of T, Boolean)) As T
        For Each c As Control In root.Controls
            Dim hit = If(TypeOf c Is T AndAlso match(CType(c, T)), CType(c, T), Find(c, match))
            If hit IsNot Nothing Then Return hit
        Next
        Return Nothing
    End Function

    Private Shared Function ShownLeaves(nodes As TreeNodeCollection) As List(Of TreeNode)
        Return nodes.Cast(Of TreeNode)().SelectMany(Function(n) If(n.Nodes.Count = 0, {n}.ToList(), ShownLeaves(n.Nodes))).ToList()
    End Function
End Class
