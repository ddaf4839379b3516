Imports System.Reflection
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

''' <summary>Job 10: the outline draft of a pasted-list run, from its tab bar, the menus, the tool bar and its context menu.</summary>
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
                                 Dim format = Find(Of ComboBox)(app.Form, Function(c) c.Items.Contains("テキスト形式 (.txt)"))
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

    Private Const Members As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

    ''' <summary>Saves the draft with a bar item, keeping the file name the save dialog offers; gives the file's text.</summary>
    Private Shared Async Function SaveAsync(app As AppWindow, item As String, extension As String) As Task(Of String)
        Dim target As String = Nothing
        Dim done As Task(Of String) = Nothing
        Dim saved = AppWindow.AnswerNextWindow(Function(f)
                                                   Dim offered = f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text
                                                   Assert.Matches("^article_outline_コーヒー_\d{8}_\d{4}" & Text.RegularExpressions.Regex.Escape(extension) & "$", offered)
                                                   done = AppWindow.AnswerNextWindow(AddressOf AppWindow.CloseMessageBox)
                                                   target = AppWindow.SaveAs(f, Path.Combine(app.AppData, offered))
                                                   Return target
                                               End Function)
        app.Click(item)
        Await saved
        Assert.StartsWith("保存完了", Await done)
        Assert.Equal(&HEF, File.ReadAllBytes(target)(0))
        Return File.ReadAllText(target)
    End Function

    ''' <summary>A right-click as X delivers it to the text box, which must open the outline menu.</summary>
    Private Shared Sub RightClick(app As AppWindow, target As Control)
        Dim wndProc = GetType(Control).GetMethod("WndProc", Members)
        Dim lParam = New IntPtr((10 << 16) Or 10)
        wndProc.Invoke(target, {Message.Create(target.Handle, &H204, New IntPtr(2), lParam)})
        wndProc.Invoke(target, {Message.Create(target.Handle, &H205, IntPtr.Zero, lParam)})
        Dim menu = CType(GetType(PopupMenu).GetField("_strip", Members).GetValue(app.Get(Of PopupMenu)("popupOutline")), ContextMenuStrip)
        Assert.True(menu.Visible, "The outline menu did not open.")
    End Sub

    Private Shared Function Find(Of T As Control)(root As Control, match As Func(Of T, Boolean)) As T
        For Each c As Control In root.Controls
            Dim hit = If(TypeOf c Is T AndAlso match(CType(c, T)), CType(c, T), Find(c, match))
            If hit IsNot Nothing Then Return hit
        Next
        Return Nothing
    End Function
End Class
