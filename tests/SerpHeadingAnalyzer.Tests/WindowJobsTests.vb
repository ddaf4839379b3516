Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab

''' <summary>The view menu switches the result tabs; ファイル > 終了 saves the settings and the next start restores them.</summary>
Public Class WindowJobsTests
    ''' <summary>The editor a bar edit item shows in the tab bar it stands in.</summary>
    Private Shared Function BarEditor(Of T)(app As AppWindow, name As String) As T
        ' Single throws unless exactly one editor is found, so a bar item linked into two bars, or
        ' into none, fails the test here.
        Return app.LinkFields(Of T)(name, "Editor").Single()
    End Function

    <Fact>
    Public Sub ViewMenu_SwitchesResultTabs_AndExitSavesWhatTheNextStartRestores()
        UiThread.RunTask(Async Function()
                             ' Both windows below open on this one temp folder, so the second
                             ' start reads whatever the first wrote on exit.
                             Dim folder = AppWindow.NewTempFolder()
                             Using app = Await AppWindow.OpenAsync(folder)
                                 Dim tabs = app.Get(Of XtraTabControl)("tabResults")
                                 ' A fresh start shows the comparison page before any menu item is
                                 ' used.
                                 Assert.Same(app.Get(Of XtraTabPage)("pageComparison"), tabs.SelectedTabPage)
                                 ' Each tuple holds a view item, the page it must select, and the
                                 ' captions the shared save and copy items must take on that page.
                                 ' The comparison entry comes last, so the loop ends on the page
                                 ' it started from.
                                 For Each v In {("bbiShowTabHeadings", "pageHeadings", "見出しCSV保存", "Markdownコピー"),
                                                ("bbiShowTabOutline", "pageOutline", "構成案を保存", "構成案コピー"),
                                                ("bbiShowTabWordFreq", "pageWordFreq", "頻出語CSV保存", "ランキングコピー"),
                                                ("bbiShowTabComparison", "pageComparison", "一覧をCSV保存", "表コピー")}
                                     app.Click(v.Item1)
                                     Assert.Same(app.Get(Of XtraTabPage)(v.Item2), tabs.SelectedTabPage)
                                     ' One pair of save and copy items serves every tab; only
                                     ' their captions follow the selected page.
                                     Assert.Equal({v.Item3, v.Item4}, {app.Get(Of BarItem)("bbiSaveCurrentTab").Caption, app.Get(Of BarItem)("bbiCopyCurrentTab").Caption})
                                     ' Only the shown tab's own bar is on screen.
                                     Assert.Equal(v.Item2 = "pageOutline", BarEditor(Of Control)(app, "beiOutlineFormat").Visible)
                                     Assert.Equal(v.Item2 = "pageWordFreq", BarEditor(Of Control)(app, "beiExcludeSearchQuery").Visible)
                                 Next

                                 ' The top count is saved by the settings dialog; the outline format and the keyword check only on exit.
                                 Await app.ClickAndAnswerAsync("bbiSettings", Function(dlg)
                                                                                  Dim combo = AppWindow.Member(Of ComboBoxEdit)(dlg, "cboTopCount")
                                                                                  ' Index 0 is the choice the second start reports as
                                                                                  ' five sites in the analyse button's caption.
                                                                                  combo.SelectedIndex = 0
                                                                                  dlg.AcceptButton.PerformClick()
                                                                                  Return ""
                                                                              End Function)
                                 ' As the loop showed, each bar editor is only visible on its own
                                 ' tab, so that tab is shown before its editor is changed.
                                 app.Click("bbiShowTabOutline")
                                 BarEditor(Of ComboBoxEdit)(app, "beiOutlineFormat").SelectedIndex = 1
                                 app.Click("bbiShowTabWordFreq")
                                 BarEditor(Of CheckEdit)(app, "beiExcludeSearchQuery").Checked = True
                                 ' Exit must leave the form disposed by the time the click
                                 ' returns.
                                 app.Click("bbiExit")
                                 Assert.True(app.Form.IsDisposed)
                             End Using

                             Using again = Await AppWindow.OpenAsync(folder)
                                 ' The bar item's EditValue holds the chosen text, not the index;
                                 ' index 1, set above, reads back as the text format.
                                 Assert.Equal("テキスト形式 (.txt)", again.Get(Of BarEditItem)("beiOutlineFormat").EditValue)
                                 Assert.Equal(1, BarEditor(Of ComboBoxEdit)(again, "beiOutlineFormat").SelectedIndex)
                                 Assert.True(BarEditor(Of CheckEdit)(again, "beiExcludeSearchQuery").Checked)
                                 ' The caption carries the top count saved earlier by the settings
                                 ' dialog.
                                 Assert.Equal("表示中の上位5サイトを一括解析", again.Get(Of BarItem)("bbiAnalyzeSerp").Caption)
                             End Using
                         End Function)
    End Sub
End Class
