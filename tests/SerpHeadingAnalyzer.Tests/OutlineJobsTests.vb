Imports DevExpress.XtraEditors

''' <summary>The outline draft of a pasted-list run, from its tab bar, the menus, the tool bar and its context menu.</summary>
Public Class OutlineJobsTests
    <Fact>
    Public Sub Outline_FormatSwitch_Regenerate_SavedAsMdAndTxt_Copied()
        UiThread.RunTask(Async Function()
                             Using site = TestSite.Start(), app = Await AppWindow.OpenAsync()
                                 app.Get(Of TextEdit)("txtKeyword").Text = "コーヒー"
                                 Await app.AnalyzePastedAsync(site.Url("/a"), site.Url("/b"), site.Url("/c"))
                                 app.Click("bbiShowTabOutline")
                                 Dim memo = app.Get(Of MemoEdit)("txtOutlineDraft")
                                 Assert.StartsWith("# 記事構成案たたき台：コーヒー", memo.Text)
                                 Assert.Equal(memo.Text, Await SaveAsync(app, "bbiSaveOutline", ".md"))

                                 ' The format box in the tab bar: the draft turns to plain text.
                                 Dim format = AppWindow.FindControl(Of ComboBox)(app.Form, Function(c) c.Items.Contains("テキスト形式 (.txt)"))
                                 format.SelectedIndex = 1
                                 Assert.StartsWith("=====", memo.Text)
                                 Assert.Contains("記事構成案たたき台：コーヒー", memo.Text)
                                 Dim plain = memo.Text
                                 Assert.Equal(plain, Await SaveAsync(app, "bbiSaveCurrentTab", ".txt"))

                                 ' Regenerate (tool bar) puts back the draft over the user's edits, and shows its tab.
                                 memo.Text = "書きかけ"
                                 app.Click("bbiShowTabWordFreq")
                                 app.Click("bbiRegenerateOutline")
                                 Assert.Same(app.Get(Of Object)("pageOutline"), app.Get(Of DevExpress.XtraTab.XtraTabControl)("tabResults").SelectedTabPage)
                                 Assert.Equal(plain, memo.Text)
                                 Assert.Equal("記事構成案たたき台を再生成しました。", app.Footer)

                                 app.Click("bbiCopyOutline")
                                 Assert.Equal(plain, Clipboard.GetText())
                             End Using
                         End Function)
    End Sub

    <Fact>
    Public Sub Outline_ContextMenu_CopiesTheSelection_AndSelectsAll()
        UiThread.RunTask(Async Function()
                             Using site = TestSite.Start(), app = Await AppWindow.OpenAsync()
                                 Await app.AnalyzePastedAsync(site.Url("/a"), site.Url("/b"))
                                 app.Click("bbiShowTabOutline")
                                 Dim memo = app.Get(Of MemoEdit)("txtOutlineDraft")
                                 Dim box = memo.Controls.OfType(Of TextBox)().Single()

                                 box.Select(2, 6)
                                 RightClick(app, box)
                                 app.Click("bbiCtxOutlineCopySel")
                                 Assert.Equal(memo.Text.Substring(2, 6), Clipboard.GetText())

                                 RightClick(app, box)
                                 app.Click("bbiCtxOutlineSelectAll")
                                 ' (Mono counts a line break as two in SelectionLength, so the copy tells what is selected.)
                                 RightClick(app, box)
                                 app.Click("bbiCtxOutlineCopySel")
                                 Assert.Equal(memo.Text, Clipboard.GetText())
                             End Using
                         End Function)
    End Sub

    ''' <summary>Saves the draft with a bar item under the file name the save dialog offers; gives the file's text.</summary>
    Private Shared Async Function SaveAsync(app As AppWindow, item As String, extension As String) As Task(Of String)
        Dim target = Await app.SaveThroughDialogAsync(item)
        Assert.Matches("^article_outline_コーヒー_\d{8}_\d{4}" & Text.RegularExpressions.Regex.Escape(extension) & "$", Path.GetFileName(target))
        Assert.Equal(&HEF, File.ReadAllBytes(target)(0))
        Return File.ReadAllText(target)
    End Function

    ''' <summary>A right-click as X delivers it to the text box, which must open the outline menu.</summary>
    Private Shared Sub RightClick(app As AppWindow, target As Control)
        AppWindow.MouseClick(target, MouseButtons.Right, New Point(10, 10))
        Assert.True(app.MenuShown("popupOutline"), "The outline menu did not open.")
    End Sub
End Class
