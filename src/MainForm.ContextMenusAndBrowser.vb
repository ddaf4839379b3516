' Handles the right-click menus of the comparison grid, headings tree, word-frequency grid,
' outline draft and manual URL box, along with the embedded WebView2 browser's events, keyword
' search, manual URL list editing, excluded-domain filtering, cancellation and status-bar
' progress. Menu handlers read the focused row or node and return quietly when data is missing.
' Otherwise they pass the result to shared helpers such as CopyToClipboardWithFeedback,
' OpenUrlInDefaultBrowser and SetFooterStatus. Site and word exclusions are kept in the form-level
' sets _excludedSiteUrls and _customExcludedWords, and each change is followed by a re-filter or
' recount so the aggregates match the set. Browser readiness lives in _isWebViewReady, which a
' browser-process exit clears and keyword search checks first.
Imports System.Text
Imports System.Threading
Imports Microsoft.Web.WebView2.Core
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Menu
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo


Imports SerpHeadingAnalyzer.Models
Imports SerpHeadingAnalyzer.Services

Partial Public Class MainForm
    Inherits XtraForm

    ''' <summary>
    ''' Opens the focused comparison row's page, but only when a row is focused, it is a
    ''' SerpPageResult and its URL is not blank.
    ''' </summary>
    Private Sub bbiCtxCompOpenUrl_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxCompOpenUrl.ItemClick
        Dim page = TryCast(viewComparison.GetFocusedRow(), SerpPageResult)
        If page Is Nothing OrElse String.IsNullOrWhiteSpace(page.Url) Then
            Return
        End If

        OpenUrlInDefaultBrowser(page.Url)
    End Sub

    Private Sub bbiCtxCompCopyUrl_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxCompCopyUrl.ItemClick
        Dim page = TryCast(viewComparison.GetFocusedRow(), SerpPageResult)
        If page Is Nothing OrElse String.IsNullOrWhiteSpace(page.Url) Then
            Return
        End If

        CopyToClipboardWithFeedback(page.Url, "選択サイトのURLをコピーしました。")
    End Sub

    ''' <summary>
    ''' Only a focused page is required here; DisplayTitle is copied without a blank check, unlike
    ''' the URL commands.
    ''' </summary>
    Private Sub bbiCtxCompCopyTitle_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxCompCopyTitle.ItemClick
        Dim page = TryCast(viewComparison.GetFocusedRow(), SerpPageResult)
        If page Is Nothing Then
            Return
        End If

        CopyToClipboardWithFeedback(page.DisplayTitle, "選択サイトのタイトルをコピーしました。")
    End Sub

    ''' <summary>
    ''' The Markdown is built by ExportService from the focused page alone, and the status message
    ''' embeds that page's display title.
    ''' </summary>
    Private Sub bbiCtxCompCopySiteHeadingsMd_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxCompCopySiteHeadingsMd.ItemClick
        Dim page = TryCast(viewComparison.GetFocusedRow(), SerpPageResult)
        If page Is Nothing Then
            Return
        End If

        CopyToClipboardWithFeedback(
            ExportService.BuildSingleSiteHeadingsMarkdown(page),
            $"「{page.DisplayTitle}」の見出し構成をMarkdown形式でコピーしました。")
    End Sub

    ''' <summary>
    ''' Excluding a site only records its URL; ApplyActiveResultFiltersAndBind must run next so
    ''' statistics, frequent words and the outline are rebuilt without that page.
    ''' </summary>
    Private Sub bbiCtxCompExcludeSite_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxCompExcludeSite.ItemClick
        Dim page = TryCast(viewComparison.GetFocusedRow(), SerpPageResult)
        If page Is Nothing OrElse String.IsNullOrWhiteSpace(page.Url) Then
            Return
        End If

        _excludedSiteUrls.Add(page.Url)
        ApplyActiveResultFiltersAndBind()
        SetFooterStatus($"「{page.DisplayTitle}」を解析結果から除外し、統計・頻出語・構成案を再集計しました。")
    End Sub

    ''' <summary>
    ''' The grid's context menu and the tab-level command share RestoreAllExcludedSites, so both
    ''' behave identically.
    ''' </summary>
    Private Sub bbiCtxCompRestoreExcludedSites_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxCompRestoreExcludedSites.ItemClick
        RestoreAllExcludedSites()
    End Sub

    Private Sub bbiTabRestoreExcludedSites_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiTabRestoreExcludedSites.ItemClick
        RestoreAllExcludedSites()
    End Sub

    ''' <summary>
    ''' Clears every excluded site and rebinds once; with nothing excluded it returns early, so no
    ''' rebind or status message happens.
    ''' </summary>
    Private Sub RestoreAllExcludedSites()
        If _excludedSiteUrls.Count = 0 Then
            Return
        End If

        _excludedSiteUrls.Clear()
        ApplyActiveResultFiltersAndBind()
        SetFooterStatus("除外していたサイトをすべて復元し、統計・頻出語・構成案を再集計しました。")
    End Sub


    ''' <summary>
    ''' Only node and column menus are replaced; other tree menu types keep the control's default
    ''' behaviour.
    ''' </summary>
    Private Sub treeHeadings_PopupMenuShowing(
            sender As Object,
            e As DevExpress.XtraTreeList.PopupMenuShowingEventArgs) Handles treeHeadings.PopupMenuShowing
        If e.MenuType <> TreeListMenuType.Node AndAlso e.MenuType <> TreeListMenuType.Column Then
            Return
        End If

        ' Focusing the node under the cursor first makes the copy and open commands act on the
        ' clicked node rather than on the one focused before.
        Dim hit = treeHeadings.CalcHitInfo(e.Point)
        If hit.Node IsNot Nothing Then
            treeHeadings.FocusedNode = hit.Node
        End If

        UpdateCommandAvailability()
        ' Allow=False suppresses the tree's built-in menu; e.Point is in tree coordinates, so it
        ' is converted to screen coordinates for ShowPopup.
        e.Allow = False
        popupHeadings.ShowPopup(treeHeadings.PointToScreen(e.Point))
    End Sub

    ''' <summary>
    ''' Refreshes command states each time the popup is about to open, so enabled flags match the
    ''' focus at that moment.
    ''' </summary>
    Private Sub popupHeadings_BeforePopup(sender As Object, e As System.ComponentModel.CancelEventArgs) _
            Handles popupHeadings.BeforePopup
        UpdateCommandAvailability()
    End Sub

    Private Sub bbiCtxTreeCopyText_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxTreeCopyText.ItemClick
        Dim focused = treeHeadings.FocusedNode
        If focused Is Nothing Then
            Return
        End If

        ' A missing or non-string HeadingText value becomes empty, and a blank result skips the
        ' copy.
        Dim headingText = If(TryCast(focused.GetValue("HeadingText"), String), String.Empty)
        If String.IsNullOrWhiteSpace(headingText) Then
            Return
        End If

        CopyToClipboardWithFeedback(headingText, "選択した見出しテキストをコピーしました。")
    End Sub

    Private Sub bbiCtxTreeCopyNodeMd_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxTreeCopyNodeMd.ItemClick
        Dim focused = treeHeadings.FocusedNode
        If focused Is Nothing Then
            Return
        End If

        Dim markdown = BuildTreeNodeSubtreeMarkdown(focused)
        If String.IsNullOrWhiteSpace(markdown) Then
            Return
        End If

        CopyToClipboardWithFeedback(markdown, "選択した見出し階層をMarkdown形式でコピーしました。")
    End Sub

    ''' <summary>
    ''' Renders the node and all of its descendants; Nothing gives an empty string, which the caller
    ''' treats as nothing to copy.
    ''' </summary>
    Private Function BuildTreeNodeSubtreeMarkdown(rootNode As TreeListNode) As String
        If rootNode Is Nothing Then
            Return String.Empty
        End If

        Dim sb As New StringBuilder()
        AppendTreeNodeMarkdownRecursive(sb, rootNode, depth:=0)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' A root node whose TagLabel ends with the rank suffix is a per-site header: it becomes a
    ''' level-2 heading plus an optional URL line, and its children restart at depth 0. Any other
    ''' node becomes a bullet indented two spaces per depth. For a rank root with a child and a
    ''' grandchild, the output is the heading, the URL line, an unindented child bullet and a
    ''' grandchild bullet with two leading spaces.
    ''' </summary>
    Private Sub AppendTreeNodeMarkdownRecursive(sb As StringBuilder, node As TreeListNode, depth As Integer)
        Dim tagLabel = TryCast(node.GetValue("TagLabel"), String)
        Dim headingText = TryCast(node.GetValue("HeadingText"), String)
        Dim url = TryCast(node.GetValue("Url"), String)

        ' Missing fields are normalised to empty strings so the formatting and the EndsWith test
        ' never see Nothing.
        tagLabel = If(tagLabel, String.Empty)
        headingText = If(headingText, String.Empty)
        url = If(url, String.Empty)

        If node.ParentNode Is Nothing AndAlso tagLabel.EndsWith("位", StringComparison.Ordinal) Then
            sb.AppendLine($"## {tagLabel}：{headingText}")
            If Not String.IsNullOrWhiteSpace(url) Then
                sb.AppendLine("- URL: " & url)
            End If
        Else
            ' Two spaces per level: depth 2 gives four spaces before the dash. A focused non-root
            ' node starts at depth 0, so its own bullet has no indent.
            Dim indent = New String(" "c, Math.Max(0, depth * 2))
            sb.AppendLine($"{indent}- [{tagLabel}] {headingText}")
        End If

        For Each childNode As TreeListNode In node.Nodes
            ' The header test is repeated for each child. Children of a rank root get depth 0 and
            ' print as top-level bullets under the heading; every other child goes one level
            ' deeper.
            Dim nextDepth = If(node.ParentNode Is Nothing AndAlso tagLabel.EndsWith("位", StringComparison.Ordinal), 0, depth + 1)
            AppendTreeNodeMarkdownRecursive(sb, childNode, nextDepth)
        Next
    End Sub

    ''' <summary>
    ''' Uses the node's Url field and ignores nodes whose value is missing, not a string, or blank.
    ''' </summary>
    Private Sub bbiCtxTreeOpenUrl_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxTreeOpenUrl.ItemClick
        Dim focused = treeHeadings.FocusedNode
        If focused Is Nothing Then
            Return
        End If

        Dim pageUrl = TryCast(focused.GetValue("Url"), String)
        If String.IsNullOrWhiteSpace(pageUrl) Then
            Return
        End If

        OpenUrlInDefaultBrowser(pageUrl)
    End Sub

    Private Sub bbiCtxTreeCopyUrl_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxTreeCopyUrl.ItemClick
        Dim focused = treeHeadings.FocusedNode
        If focused Is Nothing Then
            Return
        End If

        Dim pageUrl = TryCast(focused.GetValue("Url"), String)
        If String.IsNullOrWhiteSpace(pageUrl) Then
            Return
        End If

        CopyToClipboardWithFeedback(pageUrl, "該当ページのURLをコピーしました。")
    End Sub


    ''' <summary>
    ''' Uses the same pattern as the tree, limited to row and column menus. Focus moves only for
    ''' hits on real data rows, because the grid gives non-negative handles to data rows and
    ''' negative ones to special rows.
    ''' </summary>
    Private Sub viewWordFreq_PopupMenuShowing(
            sender As Object,
            e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles viewWordFreq.PopupMenuShowing
        If e.MenuType <> GridMenuType.Row AndAlso e.MenuType <> GridMenuType.Column Then
            Return
        End If

        Dim hit = viewWordFreq.CalcHitInfo(e.Point)
        If hit.InRow AndAlso hit.RowHandle >= 0 Then
            viewWordFreq.FocusedRowHandle = hit.RowHandle
        End If

        UpdateCommandAvailability()
        e.Allow = False
        ' The view is not a control, so the grid control converts the point to screen coordinates.
        popupWordFreq.ShowPopup(gridWordFreq.PointToScreen(e.Point))
    End Sub

    Private Sub popupWordFreq_BeforePopup(sender As Object, e As System.ComponentModel.CancelEventArgs) _
            Handles popupWordFreq.BeforePopup
        UpdateCommandAvailability()
    End Sub

    Private Sub bbiCtxWordCopyWord_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxWordCopyWord.ItemClick
        Dim focused = TryCast(viewWordFreq.GetFocusedRow(), WordFrequencyItem)
        If focused Is Nothing OrElse String.IsNullOrWhiteSpace(focused.Word) Then
            Return
        End If

        CopyToClipboardWithFeedback(focused.Word, $"共起語「{focused.Word}」をコピーしました。")
    End Sub

    ''' <summary>
    ''' Takes the first 20 entries of _currentWordFreqs in their existing order, joined by ", ";
    ''' fewer entries copy what exists, and an empty list does nothing.
    ''' </summary>
    Private Sub bbiCtxWordCopyTop20_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxWordCopyTop20.ItemClick
        If _currentWordFreqs.Count = 0 Then
            Return
        End If

        CopyToClipboardWithFeedback(String.Join(", ", _currentWordFreqs.Take(20).Select(Function(w) w.Word)), "上位20語の共起語候補をカンマ区切りでコピーしました。")
    End Sub

    Private Sub bbiCtxWordSearchInTree_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxWordSearchInTree.ItemClick
        Dim focused = TryCast(viewWordFreq.GetFocusedRow(), WordFrequencyItem)
        If focused Is Nothing OrElse String.IsNullOrWhiteSpace(focused.Word) Then
            Return
        End If

        ' Switches to the headings tab, then expands every node so matches inside collapsed
        ' branches can appear before the find filter is applied with the word.
        tabResults.SelectedTabPage = pageHeadings

        treeHeadings.ExpandAll()
        treeHeadings.ApplyFindFilter(focused.Word)

        SetFooterStatus($"見出しツリーを「{focused.Word}」で絞り込みました。")
    End Sub

    Private Sub bbiCtxWordExclude_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxWordExclude.ItemClick
        Dim focused = TryCast(viewWordFreq.GetFocusedRow(), WordFrequencyItem)
        If focused Is Nothing OrElse String.IsNullOrWhiteSpace(focused.Word) Then
            Return
        End If

        ' The order matters: the word is persisted to settings, the reset button's count is
        ' updated, and only then are the word frequencies and outline recounted without it.
        _customExcludedWords.Add(focused.Word)
        SyncCustomExcludedWordsToSettings()
        UpdateExcludedWordsUi()
        RefreshWordFrequencyAndOutline()

        SetFooterStatus($"「{focused.Word}」を共起語ランキングから除外して再集計しました。")
    End Sub

    Private Sub bbiCtxWordResetExclusions_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxWordResetExclusions.ItemClick
        ResetCustomExcludedWords()
    End Sub

    Private Sub bbiTabResetExcludedWords_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiTabResetExcludedWords.ItemClick
        ResetCustomExcludedWords()
    End Sub

    ''' <summary>
    ''' Shared by the menu and tab commands. With no custom words it returns early, skipping the
    ''' settings sync and recount.
    ''' </summary>
    Private Sub ResetCustomExcludedWords()
        If _customExcludedWords.Count = 0 Then
            Return
        End If

        _customExcludedWords.Clear()
        SyncCustomExcludedWordsToSettings()
        UpdateExcludedWordsUi()
        RefreshWordFrequencyAndOutline()

        SetFooterStatus("除外していた共起語をすべてリセットし、ランキングを再集計しました。")
    End Sub


    ''' <summary>
    ''' The reset button is shown only while at least one custom word exists; with 3 words its
    ''' caption includes "(3件)". The caption is left untouched while hidden.
    ''' </summary>
    Private Sub UpdateExcludedWordsUi()
        Dim count = _customExcludedWords.Count
        bbiTabResetExcludedWords.Visibility = If(count > 0, BarItemVisibility.Always, BarItemVisibility.Never)
        If count > 0 Then
            bbiTabResetExcludedWords.Caption = $"除外語をリセット ({count}件)"
        End If
    End Sub


    ''' <summary>
    ''' On top of the shared command states, copying needs selected text and select-all needs any
    ''' text in the draft.
    ''' </summary>
    Private Sub popupOutline_BeforePopup(sender As Object, e As System.ComponentModel.CancelEventArgs) _
            Handles popupOutline.BeforePopup
        UpdateCommandAvailability()

        bbiCtxOutlineCopySel.Enabled = txtOutlineDraft.SelectionLength > 0
        bbiCtxOutlineSelectAll.Enabled = Not String.IsNullOrEmpty(txtOutlineDraft.Text)
    End Sub

    Private Sub bbiCtxOutlineCopySel_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxOutlineCopySel.ItemClick
        If txtOutlineDraft.SelectionLength <= 0 Then
            Return
        End If

        CopyToClipboardWithFeedback(txtOutlineDraft.SelectedText, "選択した構成案テキストをコピーしました。")
    End Sub

    Private Sub bbiCtxOutlineSelectAll_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxOutlineSelectAll.ItemClick
        ' Focus is set first so that the editor shows the selection SelectAll makes.
        txtOutlineDraft.Focus()
        txtOutlineDraft.SelectAll()
    End Sub

    Private Sub popupManualUrls_BeforePopup(sender As Object, e As System.ComponentModel.CancelEventArgs) _
            Handles popupManualUrls.BeforePopup
        UpdateCommandAvailability()

        bbiCtxManualCopySel.Enabled = txtManualUrls.SelectionLength > 0
        bbiCtxManualSelectAll.Enabled = Not String.IsNullOrEmpty(txtManualUrls.Text)
    End Sub

    Private Sub bbiCtxManualCopySel_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxManualCopySel.ItemClick
        If txtManualUrls.SelectionLength <= 0 Then
            Return
        End If

        CopyToClipboardWithFeedback(txtManualUrls.SelectedText, "選択したURLをコピーしました。")
    End Sub

    Private Sub bbiCtxManualSelectAll_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCtxManualSelectAll.ItemClick
        txtManualUrls.Focus()
        txtManualUrls.SelectAll()
    End Sub

    ''' <summary>
    ''' Replaces whatever the browser host panel holds with a full-size, centred, wrapped label. The
    ''' label shows the given message followed by fixed recovery steps: update Edge and restart, or
    ''' use the paste-URL tab.
    ''' </summary>
    Private Sub ShowWebViewUnavailableFallback(guideMessage As String)
        pnlWebViewHost.Controls.Clear()

        Dim fallbackLabel As New LabelControl() With {
            .Dock = DockStyle.Fill,
            .AutoSizeMode = LabelAutoSizeMode.None,
            .Padding = New Padding(16),
            .Text = guideMessage & vbCrLf & vbCrLf &
                    "■ 対処方法：" & vbCrLf &
                    "1. Windows Update で Microsoft Edge を最新の状態にしてから、アプリを再起動してください。" & vbCrLf &
                    "2. 今すぐ解析したい場合は、上の「URL一括貼り付け」タブからURLを貼り付けて上部の「一括解析を実行」を押してください。"
        }
        fallbackLabel.Appearance.TextOptions.WordWrap = WordWrap.Wrap
        fallbackLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        fallbackLabel.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        fallbackLabel.Appearance.ForeColor = ColorTextSecondary
        ' Without UseTextOptions and UseForeColor set to True, the appearance ignores the
        ' wrapping, alignment and colour set above.
        fallbackLabel.Appearance.Options.UseTextOptions = True
        fallbackLabel.Appearance.Options.UseForeColor = True
        pnlWebViewHost.Controls.Add(fallbackLabel)
    End Sub

    ''' <summary>
    ''' Mirrors the current address into the URL box and shows a blank box instead of about:blank.
    ''' It does nothing until CoreWebView2 exists.
    ''' </summary>
    Private Sub WebView_SourceChanged(sender As Object, e As CoreWebView2SourceChangedEventArgs)
        If _webView Is Nothing OrElse _webView.CoreWebView2 Is Nothing Then
            Return
        End If

        Dim sourceUri = If(_webView.CoreWebView2.Source, String.Empty)
        beiBrowserUrl.EditValue = If(String.Equals(sourceUri, "about:blank", StringComparison.OrdinalIgnoreCase),
                                     String.Empty,
                                     sourceUri)
        UpdateCommandAvailability()
    End Sub

    ''' <summary>
    ''' Refreshes the URL box the same way as SourceChanged, then reports failed loads in the
    ''' footer.
    ''' </summary>
    Private Sub WebView_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        If _webView Is Nothing OrElse _webView.CoreWebView2 Is Nothing Then
            Return
        End If

        Dim sourceUri = If(_webView.CoreWebView2.Source, String.Empty)
        beiBrowserUrl.EditValue = If(String.Equals(sourceUri, "about:blank", StringComparison.OrdinalIgnoreCase),
                                     String.Empty,
                                     sourceUri)
        UpdateCommandAvailability()

        ' Failures on about:blank and cancelled navigations stay silent. Connection-type errors,
        ' timeouts and all other errors each get their own footer message.
        If Not e.IsSuccess AndAlso
           Not String.Equals(sourceUri, "about:blank", StringComparison.OrdinalIgnoreCase) Then

            Select Case e.WebErrorStatus
                Case CoreWebView2WebErrorStatus.OperationCanceled
                    Return
                Case CoreWebView2WebErrorStatus.ConnectionAborted,
                     CoreWebView2WebErrorStatus.ConnectionReset,
                     CoreWebView2WebErrorStatus.Disconnected,
                     CoreWebView2WebErrorStatus.CannotConnect,
                     CoreWebView2WebErrorStatus.HostNameNotResolved
                    SetFooterStatus(
                        "ページの読み込みに失敗しました（オフラインまたは接続エラー）。ネットワーク接続をご確認ください。")
                Case CoreWebView2WebErrorStatus.Timeout
                    SetFooterStatus("ページの読み込みに時間がかかりすぎました。少し待ってから再読み込みを押してください。")
                Case Else
                    SetFooterStatus("ページの表示に失敗しました。ネットワーク接続をご確認のうえ再読み込みをお試しください。")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' A link that would open a new window is loaded in this same WebView instead; an empty URI is
    ''' left to the default handling.
    ''' </summary>
    Private Sub WebView_NewWindowRequested(sender As Object, e As CoreWebView2NewWindowRequestedEventArgs)
        If Not String.IsNullOrEmpty(e.Uri) Then
            e.Handled = True
            _webView.CoreWebView2.Navigate(e.Uri)
        End If
    End Sub

    ''' <summary>
    ''' Only an exit of the browser process is handled; other failure kinds return here. Clearing
    ''' _isWebViewReady lets UpdateCommandAvailability disable browser commands, and
    ''' NavigateGoogleSearch then refuses to run.
    ''' </summary>
    Private Sub WebView_ProcessFailed(sender As Object, e As CoreWebView2ProcessFailedEventArgs)
        If e Is Nothing OrElse e.ProcessFailedKind <> CoreWebView2ProcessFailedKind.BrowserProcessExited Then
            Return
        End If

        _isWebViewReady = False
        SetFooterStatus("内蔵ブラウザが停止しました。アプリを再起動すると再び使えます（「URL一括貼り付け」タブはこのまま使えます）。")
        UpdateCommandAvailability()
    End Sub

    ''' <summary>
    ''' Falls back to 10 when user settings have not been loaded.
    ''' </summary>
    Private Function GetSelectedTopCount() As Integer
        If _userSettings Is Nothing Then
            Return 10
        End If
        Return _userSettings.GetMaxAnalyzeCount()
    End Function

    Private Sub txtKeyword_KeyDown(sender As Object, e As KeyEventArgs) Handles txtKeyword.KeyDown
        ' Enter searches only while the search button is enabled, so the keyboard follows the same
        ' availability as the button; SuppressKeyPress keeps the key from reaching the editor.
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            If btnGoogleSearch.Enabled Then
                NavigateGoogleSearch()
            End If
        End If
    End Sub

    Private Sub btnGoogleSearch_Click(sender As Object, e As EventArgs) Handles btnGoogleSearch.Click
        NavigateGoogleSearch()
    End Sub

    ''' <summary>
    ''' Checks browser readiness, then network availability, then a non-empty trimmed keyword, and
    ''' each failed check stops with its own message. Only after all three pass does it navigate to
    ''' the URL built by SerpUrlExtractorScript.
    ''' </summary>
    Private Sub NavigateGoogleSearch()
        If Not _isWebViewReady OrElse _webView Is Nothing OrElse _webView.CoreWebView2 Is Nothing Then
            XtraMessageBox.Show(
                Me,
                "内蔵ブラウザが利用できない状態です。「URL一括貼り付け」タブをご利用ください。",
                "ブラウザ未準備",
                MessageBoxButtons.OK,
                MessageBoxIcon.Exclamation)
            Return
        End If

        If Not ErrorMessageHelper.IsNetworkAvailable() Then
            SetFooterStatus("オフライン状態のためGoogle検索を実行できません。")
            XtraMessageBox.Show(
                Me,
                ErrorMessageHelper.BuildOfflineGuidanceMessage("Google検索"),
                "オフラインエラー",
                MessageBoxButtons.OK,
                MessageBoxIcon.Exclamation)
            Return
        End If

        Dim keyword = txtKeyword.Text.Trim()
        If String.IsNullOrEmpty(keyword) Then
            XtraMessageBox.Show(
                Me,
                "検索したいキーワードを入力してください。",
                "キーワード未入力",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information)
            txtKeyword.Focus()
            Return
        End If

        _webView.CoreWebView2.Navigate(SerpUrlExtractorScript.BuildGoogleSearchUrl(keyword))

        SetFooterStatus($"Google検索を開きました：「{keyword}」")
    End Sub

    ''' <summary>
    ''' An empty box is replaced by the clipboard text. Otherwise existing text loses its trailing
    ''' whitespace and the paste goes on a new line, so blank lines do not pile up. Clipboard
    ''' exceptions are shown in a message box instead of propagating.
    ''' </summary>
    Private Sub PasteUrlsFromClipboard()
        Try
            If Clipboard.ContainsText() Then
                Dim pastedText = Clipboard.GetText()

                If String.IsNullOrWhiteSpace(txtManualUrls.Text) Then
                    txtManualUrls.Text = pastedText
                Else
                    txtManualUrls.Text = txtManualUrls.Text.TrimEnd() & vbCrLf & pastedText
                End If

                SetFooterStatus("クリップボードのURLを入力欄へ貼り付けました。")
            Else
                SetFooterStatus("クリップボードにテキストデータがありませんでした。")
            End If
        Catch ex As Exception
            XtraMessageBox.Show(
                Me,
                ErrorMessageHelper.BuildClipboardErrorMessage("読み取り（貼付）", ex),
                "貼付エラー",
                MessageBoxButtons.OK,
                MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the box with only the URLs ParseManualUrlList accepts, one per line; skipped
    ''' receives the rejected line count through ByRef. If it accepts 3 and reports 2 skipped, the
    ''' footer shows 3 valid and 2 excluded.
    ''' </summary>
    Private Sub CleanManualUrls()
        Dim skipped = 0
        Dim validUrls = SerpUrlExtractorScript.ParseManualUrlList(txtManualUrls.Text, skipped)

        txtManualUrls.Text = String.Join(vbCrLf, validUrls.Select(Function(x) x.Url))

        SetFooterStatus($"URLリストを整理しました（有効 {validUrls.Count}件 / 除外 {skipped}行）。")
    End Sub

    Private Sub ClearManualUrls()
        txtManualUrls.Text = String.Empty
        SetFooterStatus("URL入力欄をクリアしました。")
    End Sub

    ''' <summary>
    ''' Returns new items for the URLs whose host is not excluded, renumbered consecutively from 1,
    ''' so the source items keep their Rank. Excluded URLs add to skippedCount, while Nothing items
    ''' are dropped without counting. For ranks 1–4 with rank 2 excluded, the result has ranks 1, 2,
    ''' 3 and skippedCount is 1.
    ''' </summary>
    Private Function FilterTargetsByExcludedDomains(
            source As List(Of ExtractedSerpUrl),
            ByRef skippedCount As Integer) As List(Of ExtractedSerpUrl)
        skippedCount = 0
        Dim result = New List(Of ExtractedSerpUrl)()

        If source Is Nothing Then
            Return result
        End If

        Dim targetRank = 1
        For Each item As ExtractedSerpUrl In source
            If item Is Nothing Then
                Continue For
            End If

            If IsUrlExcludedBySettings(item.Url) Then
                skippedCount += 1
                Continue For
            End If

            result.Add(New ExtractedSerpUrl With {
                .Rank = targetRank,
                .Url = item.Url,
                .Title = item.Title,
                .IsGoogleRedirect = item.IsGoogleRedirect
            })
            targetRank += 1
        Next

        Return result
    End Function


    ''' <summary>
    ''' With no excluded domains configured, or a URL that is blank or not absolute, the answer is
    ''' always False.
    ''' </summary>
    Private Function IsUrlExcludedBySettings(url As String) As Boolean
        If _userSettings Is Nothing OrElse _userSettings.ExcludedDomains Is Nothing OrElse _userSettings.ExcludedDomains.Count = 0 Then
            Return False
        End If

        Dim parsedUri As Uri = Nothing
        If String.IsNullOrWhiteSpace(url) OrElse Not Uri.TryCreate(url, UriKind.Absolute, parsedUri) Then
            Return False
        End If

        Return IsDomainExcludedBySettings(parsedUri.Host)
    End Function

    ''' <summary>
    ''' An entry D, after NormalizeDomainEntry, matches host D and any host ending in ".D". The
    ''' leading dot keeps a host that merely ends in D without a dot boundary from matching. Entries
    ''' that normalise to empty are skipped.
    ''' </summary>
    Private Function IsDomainExcludedBySettings(host As String) As Boolean
        If String.IsNullOrWhiteSpace(host) OrElse _userSettings Is Nothing OrElse _userSettings.ExcludedDomains Is Nothing OrElse _userSettings.ExcludedDomains.Count = 0 Then
            Return False
        End If

        ' The host is trimmed and lowercased; the comparisons below ignore case as well.
        Dim targetHost = host.Trim().ToLowerInvariant()

        For Each rawDomain In _userSettings.ExcludedDomains
            Dim normalizedDomain = SettingsDialog.NormalizeDomainEntry(rawDomain)
            If normalizedDomain.Length = 0 Then
                Continue For
            End If

            If String.Equals(targetHost, normalizedDomain, StringComparison.OrdinalIgnoreCase) OrElse
               targetHost.EndsWith("." & normalizedDomain, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' URL extraction is checked before analysis, and at most one token is cancelled per call.
    ''' Tokens already cancelled are skipped, and the cancel button is disabled at once so repeated
    ''' clicks do nothing more.
    ''' </summary>
    Private Sub CancelRunningAnalysis()
        If _isExtractingUrls AndAlso
           _extractionCts IsNot Nothing AndAlso
           Not _extractionCts.IsCancellationRequested Then

            bbiCancelAnalysis.Enabled = False
            SetFooterStatus("キャンセル処理中...")
            _extractionCts.Cancel()
            Return
        End If

        If _isAnalyzing AndAlso
           _analysisCts IsNot Nothing AndAlso
           Not _analysisCts.IsCancellationRequested Then

            bbiCancelAnalysis.Enabled = False
            SetFooterStatus("キャンセル処理中...")
            _analysisCts.Cancel()
        End If
    End Sub


    ''' <summary>
    ''' Starting a run resets the bar to 0 and shows it; ending a run only hides it, leaving the
    ''' last value in place.
    ''' </summary>
    Private Sub SetAnalyzingState(analyzing As Boolean, statusText As String)
        If analyzing Then
            SetStatusProgress(0)
            beiStatusProgress.Visibility = BarItemVisibility.Always
        Else
            beiStatusProgress.Visibility = BarItemVisibility.Never
        End If

        SetFooterStatus(statusText)
        UpdateCommandAvailability()
    End Sub

    Private Sub ApplyAnalysisProgress(info As AnalysisProgressInfo)
        ' A page still being read when a run was cancelled reports after the run has ended.
        If Not (_isAnalyzing OrElse _isExtractingUrls) Then Return
        ' The percent is clamped by SetStatusProgress; an empty message keeps the previous footer
        ' text.
        SetStatusProgress(info.Percent)
        If Not String.IsNullOrEmpty(info.Message) Then SetFooterStatus(info.Message)
    End Sub

    Private Sub SetStatusProgress(percent As Integer)
        ' Clamps to 0–100, so 120 shows as 100 and -5 as 0.
        beiStatusProgress.EditValue = Math.Max(0, Math.Min(100, percent))
    End Sub

End Class
