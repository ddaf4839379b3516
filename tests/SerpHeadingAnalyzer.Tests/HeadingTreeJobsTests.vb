Imports DevExpress.XtraTreeList.Nodes

''' <summary>The heading tree after a pasted-list run over the test site (a 404 page failing).</summary>
Public Class HeadingTreeJobsTests
    <Fact>
    Public Sub HeadingTree_ExpandCollapse_ContextMenu_CopyAllAndSaveCsv()
        UiThread.RunTask(Async Function()
                             Using site = TestSite.Start(), app = Await AppWindow.OpenAsync()
                                 ' Pasting the two URLs ranks /a first and the failing page
                                 ' second.
                                 Await app.AnalyzePastedAsync(site.Url("/a"), site.Url("/gone"))
                                 ' Inner reaches the TreeView drawn inside the heading control,
                                 ' and each of its nodes' Tag holds the matching TreeListNode.
                                 Dim tree = app.Inner(Of TreeView)("treeHeadings")
                                 ' Pages and their H1s open: 2 pages, the H1 and its 3 H2s; 3 H3s hidden.
                                 Assert.Equal(6, Shown(tree).Count)

                                 app.Click("bbiCollapseAllHeadings")
                                 ' Collapsing also brings the heading tab to the front.
                                 Assert.Same(app.Get(Of Object)("pageHeadings"), app.Get(Of DevExpress.XtraTab.XtraTabControl)("tabResults").SelectedTabPage)
                                 Assert.Equal({"1位", "2位"}, Shown(tree).Select(Function(n) n.Text))
                                 app.Click("bbiBarExpandHeadings")
                                 ' Fully expanded, the count is 2 pages + 1 H1 + 3 H2s + 3 H3s =
                                 ' 9, and the failed page adds no headings.
                                 Assert.Equal(9, Shown(tree).Count)
                                 app.Click("bbiBarCollapseHeadings")
                                 Assert.Equal(2, Shown(tree).Count)
                                 app.Click("bbiExpandAllHeadings")
                                 Assert.Equal(9, Shown(tree).Count)

                                 ' The context menu acts on the node right-clicked.
                                 RightClick(tree, "お湯の温度と蒸らし")
                                 app.Click("bbiCtxTreeCopyText")
                                 Assert.Equal("お湯の温度と蒸らし", Clipboard.GetText())
                                 app.Click("bbiCtxTreeCopyNodeMd")
                                 ' Node Markdown holds the node and its subtree, indented relative
                                 ' to that node. Stripping CR makes the check independent of line
                                 ' endings.
                                 Assert.Equal($"- [H2] お湯の温度と蒸らし{vbLf}  - [H3] お湯の温度と蒸らしのポイント2{vbLf}", Clipboard.GetText().Replace(vbCr, ""))
                                 app.Click("bbiCtxTreeCopyUrl")
                                 Assert.Equal(site.Url("/a"), Clipboard.GetText())
                                 ' UrlsOpenedBy captures what the open command would launch
                                 ' instead of starting a browser.
                                 Assert.Equal({site.Url("/a")}, AppWindow.UrlsOpenedBy(Sub() app.Click("bbiCtxTreeOpenUrl")))

                                 ' A page's node gives a section with its URL, its headings nested below.
                                 RightClick(tree, "コーヒーの淹れ方入門（")
                                 app.Click("bbiCtxTreeCopyNodeMd")
                                 ' After CR is removed, splitting on LF gives one element per
                                 ' line.
                                 Dim md = Clipboard.GetText().Replace(vbCr, "").Split(vbLf(0))
                                 Assert.StartsWith("## 1位：コーヒーの淹れ方入門（本文 ", md(0))
                                 Assert.Equal({"- URL: " & site.Url("/a"), "- [H1] ハンドドリップの基本", "  - [H2] 必要な道具とコーヒー豆", "    - [H3] 必要な道具とコーヒー豆のポイント1"}, md.Skip(1).Take(4))

                                 app.Click("bbiCopyHeadingsMd")
                                 Dim all = Clipboard.GetText()
                                 Assert.StartsWith("## 1位：コーヒーの淹れ方入門（", all)
                                 Assert.Contains("## 2位：", all)
                                 Assert.Contains("- 状態: ", all)

                                 ' SaveThroughDialogAsync answers the save dialog with the given
                                 ' name and returns the written file's path.
                                 Dim csv = File.ReadAllBytes(Await app.SaveThroughDialogAsync("bbiExportHeadingsCsv", "見出し.csv"))
                                 Assert.Equal(New Byte() {&HEF, &HBB, &HBF}, csv.Take(3).ToArray())
                                 Dim lines = Text.Encoding.UTF8.GetString(csv, 3, csv.Length - 3).Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                                 Assert.Equal("順位,サイトタイトル,タグ,見出しテキスト,見出し文字数,ドメイン,URL", lines(0))
                                 ' The header plus /a's seven headings; the failed page adds no
                                 ' rows.
                                 Assert.Equal(8, lines.Length)
                                 ' The length column counts characters: ハンドドリップの基本 has 10.
                                 Assert.Equal($"1,コーヒーの淹れ方入門,H1,ハンドドリップの基本,10,127.0.0.1,{site.Url("/a")}", lines(1))
                             End Using
                         End Function)
    End Sub

    ''' <summary>The tree's rows on screen (those whose parents are all open), in order.</summary>
    Private Shared Function Shown(tree As TreeView) As List(Of TreeNode)
        ' Collects the visible rows depth-first, descending only into expanded nodes, so the order
        ' matches what a user sees top to bottom.
        Dim rows As New List(Of TreeNode)()
        AddShown(tree.Nodes, rows)
        Return rows
    End Function

    Private Shared Sub AddShown(nodes As TreeNodeCollection, rows As List(Of TreeNode))
        For Each n As TreeNode In nodes
            rows.Add(n)
            If n.IsExpanded Then AddShown(n.Nodes, rows)
        Next
    End Sub

    ''' <summary>Right-clicks the row whose heading text starts with the text.</summary>
    Private Shared Sub RightClick(tree As TreeView, heading As String)
        ' First throws when no visible row matches, so the target must be on screen. The text
        ' comes from the TreeListNode's HeadingText column, not from the row label.
        Dim row = Shown(tree).First(Function(n) CStr(CType(n.Tag, TreeListNode).GetValue("HeadingText")).StartsWith(heading))
        ' The click lands 5 pixels inside the row's left edge, at its vertical middle.
        AppWindow.MouseClick(tree, MouseButtons.Right, New Point(row.Bounds.X + 5, row.Bounds.Y + row.Bounds.Height \ 2))
    End Sub
End Class
