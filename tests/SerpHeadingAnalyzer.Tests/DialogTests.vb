Imports DevExpress.XtraEditors

''' <summary>The settings, site detail and about dialogs, opened and used as the main window uses them.</summary>
Public Class DialogTests
    ''' <summary>Shows the dialog modally, runs the user's steps once it is on screen and returns how it closed.</summary>
    Private Shared Function ShowAndUse(dlg As Form, steps As Action) As DialogResult
        ' ShowDialog blocks in its own message loop, so the steps run from the Shown handler. An
        ' exception thrown there is kept instead of escaping into that loop, and is rethrown,
        ' wrapped, once ShowDialog has returned.
        Dim failure As Exception = Nothing
        AddHandler dlg.Shown, Sub()
                                  Try
                                      steps()
                                  Catch ex As Exception
                                      failure = ex
                                  End Try
                                  ' When a step has already closed the dialog, for example by
                                  ' pressing OK, it is no longer visible and is left alone.
                                  ' Otherwise, such as after a failed assertion, it is closed here
                                  ' so that ShowDialog returns.
                                  If dlg.Visible Then dlg.Close()
                              End Sub
        ' A dialog closed by the Close above, with no result set, returns Cancel.
        Dim result = dlg.ShowDialog()
        If failure IsNot Nothing Then Throw New Exception("Dialog step failed", failure)
        Return result
    End Function

    ''' <summary>
    ''' Settings are saved to and loaded from a temporary LOCALAPPDATA, so the dialog opens on
    ''' values that went through the settings file.
    ''' </summary>
    <Fact>
    Public Sub SettingsDialog_OpensOnSavedSettings_ResetsAndAppliesEditedValues()
        Dim dir = Path.Combine(Path.GetTempPath(), "sha-dlg-" & Guid.NewGuid().ToString("N"))
        Dim oldAppData = Environment.GetEnvironmentVariable("LOCALAPPDATA")
        ' LOCALAPPDATA is changed for this test only and is restored in Finally.
        Environment.SetEnvironmentVariable("LOCALAPPDATA", dir)
        Try
            Dim err As String = Nothing
            ' TrySave reports failure through err, which becomes the assertion message. A timeout
            ' of 99 and a concurrency of 0 lie outside the ranges the editors show, as the
            ' assertions below find (60 and 1).
            Assert.True(UserSettingsService.TrySave(New UserAppSettings With {
                .LastTopCountIndex = 0, .RequestTimeoutSeconds = 99, .MaxConcurrency = 0, .RequestIntervalMs = 250,
                .ExcludeSearchQuery = True, .ExcludedDomains = New List(Of String) From {"a.example", "b.example"},
                .CustomExcludedWords = New List(Of String) From {"おすすめ"}}, err), err)
            ' The dialog is built on the loaded object, and ApplyTo later writes the edits back
            ' into that same object.
            Dim target = UserSettingsService.Load()

            UiThread.Run(Sub()
                             Using dlg As New SettingsDialog(target)
                                 Dim result = ShowAndUse(dlg, Sub()
                                     ' Saved values are shown, clamped into the editors' ranges.
                                     Assert.Equal(0, AppWindow.Member(Of ComboBoxEdit)(dlg, "cboTopCount").SelectedIndex)
                                     ' The timeout of 99 is shown as 60 and the concurrency of 0
                                     ' as 1, because the spin editors hold values to their limits.
                                     Assert.Equal(60D, AppWindow.Member(Of SpinEdit)(dlg, "spnTimeoutSec").Value)
                                     Assert.Equal(1D, AppWindow.Member(Of SpinEdit)(dlg, "spnMaxConcurrency").Value)
                                     Assert.Equal(250D, AppWindow.Member(Of SpinEdit)(dlg, "spnRequestIntervalMs").Value)
                                     Assert.True(AppWindow.Member(Of CheckEdit)(dlg, "chkExcludeSearchQuery").Checked)
                                     Assert.Equal("a.example" & vbCrLf & "b.example", AppWindow.Member(Of MemoEdit)(dlg, "txtExcludedDomains").Text)
                                     Assert.Equal("おすすめ", AppWindow.Member(Of MemoEdit)(dlg, "txtExcludedWords").Text)

                                     ' Reset changes the editors while the dialog stays open, and
                                     ' the next assertions read the defaults it puts in.
                                     AppWindow.Member(Of SimpleButton)(dlg, "btnResetDefaults").PerformClick()
                                     Assert.Equal(1, AppWindow.Member(Of ComboBoxEdit)(dlg, "cboTopCount").SelectedIndex)
                                     Assert.Equal(15D, AppWindow.Member(Of SpinEdit)(dlg, "spnTimeoutSec").Value)
                                     Assert.Equal(4D, AppWindow.Member(Of SpinEdit)(dlg, "spnMaxConcurrency").Value)
                                     Assert.Equal(0D, AppWindow.Member(Of SpinEdit)(dlg, "spnRequestIntervalMs").Value)
                                     Assert.False(AppWindow.Member(Of CheckEdit)(dlg, "chkExcludeSearchQuery").Checked)
                                     Assert.Equal("", AppWindow.Member(Of MemoEdit)(dlg, "txtExcludedDomains").Text)

                                     ' Edits as a user makes them; out-of-range numbers are held to the ranges.
                                     AppWindow.Member(Of ComboBoxEdit)(dlg, "cboTopCount").SelectedIndex = 0
                                     ' Each value is outside its range: the timeout of 3 comes out
                                     ' as 5, the concurrency of 12 as 8, and 9000 ms as 5000, as
                                     ' checked after ApplyTo.
                                     AppWindow.Member(Of SpinEdit)(dlg, "spnTimeoutSec").EditValue = 3
                                     AppWindow.Member(Of SpinEdit)(dlg, "spnMaxConcurrency").EditValue = 12
                                     AppWindow.Member(Of SpinEdit)(dlg, "spnRequestIntervalMs").EditValue = 9000
                                     AppWindow.Member(Of CheckEdit)(dlg, "chkExcludeSearchQuery").Checked = True
                                     AppWindow.Member(Of MemoEdit)(dlg, "txtExcludedDomains").Text =
                                         "https://www.Example.com/path" & vbCrLf & "# comment" & vbCrLf & "example.com, .Foo.org.、shop.example/x"
                                     ' "SEO、seo" is kept once as SEO, the first spelling, since
                                     ' case is ignored. "#memo" is dropped as a comment, and "  対策
                                     ' ," loses its spaces and trailing comma.
                                     AppWindow.Member(Of MemoEdit)(dlg, "txtExcludedWords").Text = "SEO、seo" & vbLf & "#memo" & vbLf & "  対策  ,"
                                     AppWindow.Member(Of SimpleButton)(dlg, "btnOk").PerformClick()
                                 End Sub)
                                 Assert.Equal(DialogResult.OK, result)
                                 ' ApplyTo copies the editors' values into target after the dialog
                                 ' has closed but before it is disposed.
                                 dlg.ApplyTo(target)
                             End Using
                         End Sub)

            ' Index 0 was chosen again after the reset, so the reset's 1 does not remain.
            Assert.Equal(0, target.LastTopCountIndex)
            Assert.Equal(5, target.RequestTimeoutSeconds)
            Assert.Equal(8, target.MaxConcurrency)
            Assert.Equal(5000, target.RequestIntervalMs)
            Assert.True(target.ExcludeSearchQuery)
            Assert.Equal({"example.com", "foo.org", "shop.example"}, target.ExcludedDomains.ToArray())
            Assert.Equal({"SEO", "対策"}, target.CustomExcludedWords.ToArray())
        Finally
            ' Restoring LOCALAPPDATA and deleting the folder run even after a failed assertion, so
            ' later tests keep their own settings location.
            Environment.SetEnvironmentVariable("LOCALAPPDATA", oldAppData)
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub SiteHeadingDetailDialog_ShowsFactsAndTree_CopiesMarkdownOnlyForSuccessfulPageWithHeadings()
        Dim page As New SerpPageResult With {
            .Rank = 2, .Url = "https://www.example.com/a", .Domain = "example.com", .IsSuccess = True, .StatusText = "成功",
            .PageTitle = "見出しの付け方", .MetaDescription = "説明文です。", .BodyCharCount = 12345}
        ' Levels 1, 2, 3, 3, 2 build one H1 with two H2 children, the first of which holds both
        ' H3s. Order runs from 1 to 5.
        Dim levels = {1, 2, 3, 3, 2}
        Dim texts = {"はじめに", "基本", "手順A", "手順B", "まとめ"}
        For i = 0 To levels.Length - 1
            page.Headings.Add(New HeadingItem With {.Order = i + 1, .Level = levels(i), .Text = texts(i)})
        Next
        ' The failed page still carries a heading, so its disabled copy button below follows from
        ' the failure and not from an empty list.
        Dim failed As New SerpPageResult With {.Rank = 3, .Url = "https://bad.example/", .Domain = "bad.example", .StatusText = "取得失敗", .ErrorMessage = "タイムアウト"}
        failed.Headings.Add(New HeadingItem With {.Level = 1, .Text = "x"})

        UiThread.Run(Sub()
                         Using dlg As New SiteHeadingDetailDialog(page)
                             ShowAndUse(dlg, Sub()
                                 Assert.Contains("2位", AppWindow.Member(Of LabelControl)(dlg, "lblHeaderMeta").Text)
                                 Assert.Contains("example.com", AppWindow.Member(Of LabelControl)(dlg, "lblHeaderMeta").Text)
                                 Assert.Equal("見出しの付け方", AppWindow.Member(Of LabelControl)(dlg, "lblHeaderTitle").Text)
                                 Assert.Equal(page.Url, AppWindow.Member(Of TextEdit)(dlg, "txtUrl").Text)
                                 Assert.Equal("説明文です。", AppWindow.Member(Of MemoEdit)(dlg, "txtMetaDescription").Text)
                                 ' A BodyCharCount of 12345 is shown with a thousands separator as
                                 ' 12,345.
                                 Assert.Contains("12,345文字", AppWindow.Member(Of LabelControl)(dlg, "lblMetricsSummary").Text)
                                 Assert.Contains("合計 5件", AppWindow.Member(Of LabelControl)(dlg, "lblHeadingsHeader").Text)

                                 ' H1 > H2 > H3: one root, two H2s under it, two H3s under the first H2.
                                 Dim tree = AppWindow.Member(Of DevExpress.XtraTreeList.TreeList)(dlg, "treeSiteHeadings")
                                 Assert.Equal(1, tree.Nodes.Count)
                                 Dim h1 = tree.Nodes(0)
                                 Assert.Equal("はじめに", h1.GetValue("HeadingText"))
                                 Assert.Equal(2, h1.Nodes.Count)
                                 Assert.Equal("H2", h1.Nodes(0).GetValue("TagLabel"))
                                 Assert.Equal({"手順A", "手順B"}, {CStr(h1.Nodes(0).Nodes(0).GetValue("HeadingText")), CStr(h1.Nodes(0).Nodes(1).GetValue("HeadingText"))})
                                 Assert.Equal("まとめ", h1.Nodes(1).GetValue("HeadingText"))

                                 Dim copy = AppWindow.Member(Of SimpleButton)(dlg, "btnCopyMarkdown")
                                 Assert.True(copy.Enabled)
                                 copy.PerformClick()
                                 ' Each heading becomes a list item indented two spaces per level
                                 ' below H1. The two empty strings at the end of the join give a
                                 ' blank line and a final newline.
                                 Assert.Equal(String.Join(Environment.NewLine, "## 2位：見出しの付け方（12,345文字）", "- URL: https://www.example.com/a",
                                              "- [H1] はじめに", "  - [H2] 基本", "    - [H3] 手順A", "    - [H3] 手順B", "  - [H2] まとめ", "", ""), Clipboard.GetText())
                                 Assert.Equal("見出し構成をMarkdown形式でコピーしました。", AppWindow.Member(Of LabelControl)(dlg, "lblCopyFeedback").Text)
                                 ' The open button hands the page URL to the system opener, and
                                 ' UrlsOpenedBy waits for that one recorded URL.
                                 Assert.Equal({page.Url}, AppWindow.UrlsOpenedBy(Sub() AppWindow.Member(Of SimpleButton)(dlg, "btnOpenBrowser").PerformClick()))
                                 AppWindow.Member(Of SimpleButton)(dlg, "btnCopyUrl").PerformClick()
                                 Assert.Equal(page.Url, Clipboard.GetText())
                             End Sub)
                         End Using
                         ' The second case is a successful page with no headings. It and the
                         ' failed page both get a disabled copy button.
                         For Each other In {failed, New SerpPageResult With {.IsSuccess = True, .Url = "https://e.example/"}}
                             Using dlg As New SiteHeadingDetailDialog(other)
                                 ShowAndUse(dlg, Sub() Assert.False(AppWindow.Member(Of SimpleButton)(dlg, "btnCopyMarkdown").Enabled))
                                 ' For the failed page, the meta description box shows the error
                                 ' message instead.
                                 If Not other.IsSuccess Then Assert.Equal("タイムアウト", AppWindow.Member(Of MemoEdit)(dlg, "txtMetaDescription").Text)
                             End Using
                         Next
                     End Sub)
    End Sub

    <Fact>
    Public Sub AboutForm_OpensAndShowsTheVersion()
        ' The version comes from the assembly that holds AboutForm, and the label shows only its
        ' major, minor and build parts.
        Dim v = GetType(AboutForm).Assembly.GetName().Version
        UiThread.Run(Sub()
                         Using dlg As New AboutForm()
                             ShowAndUse(dlg, Sub() Assert.Equal($"バージョン {v.Major}.{v.Minor}.{v.Build}", AppWindow.Member(Of LabelControl)(dlg, "lblVersion").Text))
                         End Using
                     End Sub)
    End Sub
End Class
