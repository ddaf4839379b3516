' Sets up the columns of the heading tree and the word-frequency grid, and keeps every ribbon, bar
' and context-menu command enabled or disabled to match the current state.
' UpdateCommandAvailability rebuilds all flags from scratch on each call. It reads the busy flags,
' the browser state from TryReadBrowserState, the manual URL text, the result collections and the
' selected tabs, then refreshes the three context menus. Text edits, tab switches, focus changes
' and popup opening all funnel into it or into one of those context updaters. The generic Save and
' Copy commands branch four ways on the selected result tab, and that branching is repeated in the
' availability logic, the toolbar captions and the click dispatchers, so all of them must be
' changed together.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports SerpHeadingAnalyzer.Models
Imports SerpHeadingAnalyzer.Services

Partial Public Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Binds the tree as a self-referencing list. Each row's NodeId is its key and ParentId points
    ''' to its parent, and rows whose ParentId equals RootValue 0 become top-level nodes. Columns
    ''' are cleared first, so calling this again rebuilds the same four columns instead of adding
    ''' duplicates.
    ''' </summary>
    Private Sub ConfigureHeadingTree()
        treeHeadings.BeginUpdate()

        ' BeginUpdate is paired with EndUpdate in Finally, so the tree's repaint lock is released
        ' even if adding a column throws.
        Try
            treeHeadings.Columns.Clear()
            ' A row height of -1 lets the control size rows itself instead of using a fixed pixel
            ' height.
            treeHeadings.RowHeight = -1
            treeHeadings.KeyFieldName = "NodeId"
            treeHeadings.ParentFieldName = "ParentId"
            treeHeadings.RootValue = 0
            ' The tree is display-only: editing is switched off and the control is also marked
            ' read-only.
            treeHeadings.OptionsBehavior.Editable = False
            treeHeadings.OptionsBehavior.ReadOnly = True
            treeHeadings.OptionsView.ShowIndicator = False
            treeHeadings.OptionsView.AutoWidth = False
            treeHeadings.OptionsView.EnableAppearanceEvenRow = True
            ' The find panel stays visible and searches across the shown columns of the bound
            ' rows.
            treeHeadings.OptionsFind.AlwaysVisible = True
            treeHeadings.OptionsFind.FindNullPrompt = "見出しキーワードで検索..."

            ' Each FieldName must match a property name on the bound row objects. A column whose
            ' field is missing shows empty cells, so renaming model properties means updating
            ' these strings.
            Dim tagColumn = treeHeadings.Columns.Add()
            tagColumn.FieldName = "TagLabel"
            tagColumn.Caption = "階層 / タグ"
            tagColumn.Width = 96
            tagColumn.VisibleIndex = 0

            Dim headingColumn = treeHeadings.Columns.Add()
            headingColumn.FieldName = "HeadingText"
            headingColumn.Caption = "見出しテキスト"
            headingColumn.Width = 370
            headingColumn.VisibleIndex = 1

            Dim charCountColumn = treeHeadings.Columns.Add()
            charCountColumn.FieldName = "CharCount"
            charCountColumn.Caption = "文字数"
            charCountColumn.Width = 70
            charCountColumn.VisibleIndex = 2
            ' The "n0" format groups thousands and drops decimals, so 1234 displays as "1,234"
            ' under a culture that uses comma grouping.
            charCountColumn.Format.FormatType = DevExpress.Utils.FormatType.Numeric
            charCountColumn.Format.FormatString = "n0"
            charCountColumn.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
            ' The right alignment set above only applies because UseTextOptions is switched on for
            ' the cell appearance.
            charCountColumn.AppearanceCell.Options.UseTextOptions = True

            Dim domainColumn = treeHeadings.Columns.Add()
            domainColumn.FieldName = "Domain"
            domainColumn.Caption = "ドメイン"
            domainColumn.Width = 140
            domainColumn.VisibleIndex = 3
        Finally
            treeHeadings.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the read-only word-frequency grid the same way as the tree, under a
    ''' BeginUpdate/EndUpdate pair, and clears old columns first so repeated calls stay idempotent.
    ''' </summary>
    Private Sub ConfigureWordFrequencyGrid()
        viewWordFreq.BeginUpdate()

        Try
            viewWordFreq.Columns.Clear()
            viewWordFreq.RowHeight = -1
            viewWordFreq.OptionsBehavior.Editable = False
            viewWordFreq.OptionsBehavior.ReadOnly = True
            viewWordFreq.OptionsView.ShowGroupPanel = False
            viewWordFreq.OptionsView.ColumnAutoWidth = False
            viewWordFreq.OptionsView.EnableAppearanceEvenRow = True
            viewWordFreq.OptionsFind.AlwaysVisible = True
            viewWordFreq.OptionsFind.FindNullPrompt = "キーワードで絞り込み..."
            ' The bold header font only takes effect together with the UseFont flag set on the
            ' next line.
            viewWordFreq.Appearance.HeaderPanel.Font = New Font("Yu Gothic UI", 9.0F, FontStyle.Bold)
            viewWordFreq.Appearance.HeaderPanel.Options.UseFont = True

            ' Column order on screen follows the order of these calls, because each one appends a
            ' visible column.
            AddGridColumn(viewWordFreq, "Rank", "順位", 50, HorzAlignment.Center, "n0")
            AddGridColumn(viewWordFreq, "Word", "頻出キーワード（共起語候補）", 195, HorzAlignment.Near, Nothing)
            AddGridColumn(viewWordFreq, "Category", "語種", 80, HorzAlignment.Center, Nothing)
            ' Coverage is shown twice: as preformatted text with no numeric format, and as a
            ' percentage formatted "f1" with one decimal, so 66.666 displays as "66.7".
            AddGridColumn(viewWordFreq, "SiteCoverageText", "出現サイト数", 106, HorzAlignment.Center, Nothing)
            AddGridColumn(viewWordFreq, "SiteCoveragePercent", "出現率(%)", 86, HorzAlignment.Far, "f1")
            AddGridColumn(viewWordFreq, "TotalOccurrences", "総出現回数", 88, HorzAlignment.Far, "n0")
            AddGridColumn(viewWordFreq, "HeadingOccurrences", "見出し内回数", 96, HorzAlignment.Far, "n0")
        Finally
            viewWordFreq.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Appends one visible column with a fixed width and alignment. A numeric display format is
    ''' applied only when numericFormat is not null or empty, and text columns pass Nothing to keep
    ''' the raw value text.
    ''' </summary>
    Private Shared Sub AddGridColumn(
                                    view As GridView,
                                    fieldName As String,
                                    caption As String,
                                    width As Integer,
                                    alignment As HorzAlignment,
                                    numericFormat As String)
        Dim column = view.Columns.AddVisible(fieldName, caption)
        column.Width = width
        column.AppearanceCell.TextOptions.HAlignment = alignment
        column.AppearanceCell.Options.UseTextOptions = True

        ' With no format string the column's DisplayFormat is left at its default, and values
        ' render as their plain text.
        If Not String.IsNullOrEmpty(numericFormat) Then
            column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            column.DisplayFormat.FormatString = numericFormat
        End If
    End Sub

    ''' <summary>
    ''' Shows a hand cursor over the bottom dock while the credit link item is highlighted and the
    ''' default cursor otherwise. Items are matched by reference, and a Nothing link means no item
    ''' is highlighted.
    ''' </summary>
    Private Sub barManager_HighlightedLinkChanged(sender As Object, e As DevExpress.XtraBars.HighlightedLinkChangedEventArgs) Handles barManager.HighlightedLinkChanged
        Dim targetCursor = If(e.Link IsNot Nothing AndAlso Object.ReferenceEquals(e.Link.Item, bbiCreditLink), Cursors.Hand, Cursors.Default)
        ' The cursor is assigned only when it actually changes, so repeated highlight events don't
        ' reassign the same value.
        If barDockControlBottom.Cursor <> targetCursor Then
            barDockControlBottom.Cursor = targetCursor
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the enabled state of every command from current state instead of tracking changes
    ''' incrementally, so it can be called from any event without ordering concerns. Running an
    ''' analysis or extracting URLs counts as busy and blocks most commands.
    ''' </summary>
    Private Sub UpdateCommandAvailability()
        Dim busy = _isAnalyzing OrElse _isExtractingUrls
        Dim hasKeyword = Not String.IsNullOrWhiteSpace(txtKeyword.Text)
        Dim browserSourceUrl = String.Empty
        Dim canGoBack = False
        Dim canGoForward = False
        ' When the WebView isn't usable this returns False and leaves the URL empty, which
        ' disables the search, navigation and SERP-based commands below.
        Dim hasBrowserState = TryReadBrowserState(browserSourceUrl, canGoBack, canGoForward)
        Dim canStartGoogleSearch = Not busy AndAlso hasBrowserState AndAlso hasKeyword
        ' An empty source or "about:blank" (case-insensitive) counts as a blank page, and reload
        ' is not offered for it.
        Dim isBrowserBlankState = String.IsNullOrWhiteSpace(browserSourceUrl) OrElse String.Equals(browserSourceUrl, "about:blank", StringComparison.OrdinalIgnoreCase)
        Dim isOnGoogleSearchResultsPage = hasBrowserState AndAlso SerpUrlExtractorScript.IsGoogleSearchResultUrl(browserSourceUrl)
        Dim manualUrlCount = 0
        ' Manual analysis needs at least one URL parsed from the text, while clean and clear only
        ' need non-blank text. Text that yields no parsed entries therefore still enables cleanup
        ' but not analysis. The count output is not used here.
        Dim hasManualUrlInput = SerpUrlExtractorScript.ParseManualUrlList(txtManualUrls.Text, manualUrlCount).Count > 0
        Dim hasManualUrlText = Not String.IsNullOrWhiteSpace(txtManualUrls.Text)
        Dim isManualTabSelected = tabSource.SelectedTabPage Is pageManualUrls
        ' The run-analysis command follows the source tab: the manual-URL tab requires parsed
        ' URLs, and any other tab requires the browser to be on a Google results page.
        Dim canRunActiveAnalysis = Not busy AndAlso If(isManualTabSelected, hasManualUrlInput, isOnGoogleSearchResultsPage)
        Dim canAnalyzeSerp = Not busy AndAlso isOnGoogleSearchResultsPage
        Dim canPreviewUrls = Not busy AndAlso isOnGoogleSearchResultsPage
        Dim canAnalyzeManualUrls = Not busy AndAlso hasManualUrlInput
        ' A result set can exist while every page in it failed. The "successful" flag additionally
        ' requires stats with SuccessCount above zero, and the outline flag also requires
        ' non-blank draft text.
        Dim hasResults = _currentResults IsNot Nothing AndAlso _currentResults.Count > 0
        Dim hasSuccessfulResults = hasResults AndAlso _currentStats IsNot Nothing AndAlso _currentStats.SuccessCount > 0
        Dim hasTreeNodes = hasResults AndAlso treeHeadings.Nodes.Count > 0
        Dim hasWordFrequencies = _currentWordFreqs IsNot Nothing AndAlso _currentWordFreqs.Count > 0
        Dim hasOutlineDraft = hasSuccessfulResults AndAlso Not String.IsNullOrWhiteSpace(txtOutlineDraft.Text)

        Dim canSaveCurrentTab As Boolean
        Dim canCopyCurrentTab As Boolean

        ' The branches mirror UpdateToolbarForActiveResultTab and the Save/Copy dispatchers, and
        ' the final Else stands for the outline tab. On the headings tab, saving needs at least
        ' one successful page, but copying Markdown only needs results.
        If tabResults.SelectedTabPage Is pageComparison Then
            canSaveCurrentTab = hasResults
            canCopyCurrentTab = hasResults
        ElseIf tabResults.SelectedTabPage Is pageHeadings Then
            canSaveCurrentTab = hasSuccessfulResults
            canCopyCurrentTab = hasResults
        ElseIf tabResults.SelectedTabPage Is pageWordFreq Then
            canSaveCurrentTab = hasWordFrequencies
            canCopyCurrentTab = hasWordFrequencies
        Else
            canSaveCurrentTab = hasOutlineDraft
            canCopyCurrentTab = hasOutlineDraft
        End If

        ' Back, forward and reload all require a readable, idle browser. Back and forward also
        ' follow the WebView's own history flags.
        Dim canNavigateBack = Not busy AndAlso hasBrowserState AndAlso canGoBack
        Dim canNavigateForward = Not busy AndAlso hasBrowserState AndAlso canGoForward
        Dim canReloadPage = Not busy AndAlso hasBrowserState AndAlso Not isBrowserBlankState

        ' Ribbon items and their bar counterparts receive the same flag, so the two surfaces never
        ' disagree.
        btnGoogleSearch.Enabled = canStartGoogleSearch
        bbiGoogleSearch.Enabled = canStartGoogleSearch
        bbiRunActiveAnalysis.Enabled = canRunActiveAnalysis
        bbiAnalyzeSerp.Enabled = canAnalyzeSerp
        bbiPreviewExtractedUrls.Enabled = canPreviewUrls
        bbiBarPreviewUrls.Enabled = canPreviewUrls
        bbiAnalyzeManualUrls.Enabled = canAnalyzeManualUrls
        ' Cancel is the only command tied directly to the busy state: it is enabled exactly while
        ' work is running, and Settings is locked during that time.
        bbiCancelAnalysis.Enabled = busy
        bbiSettings.Enabled = Not busy
        bbiBrowserBack.Enabled = canNavigateBack
        bbiBrowserForward.Enabled = canNavigateForward
        bbiBrowserReload.Enabled = canReloadPage
        bbiPasteUrls.Enabled = Not busy
        bbiBarPasteUrls.Enabled = Not busy
        bbiCleanUrls.Enabled = Not busy AndAlso hasManualUrlText
        bbiBarCleanUrls.Enabled = Not busy AndAlso hasManualUrlText
        bbiClearUrls.Enabled = Not busy AndAlso hasManualUrlText
        bbiBarClearUrls.Enabled = Not busy AndAlso hasManualUrlText
        bbiSaveCurrentTab.Enabled = canSaveCurrentTab
        bbiCopyCurrentTab.Enabled = canCopyCurrentTab
        bbiExportComparisonCsv.Enabled = hasResults
        bbiCopyComparisonTsv.Enabled = hasResults
        bbiExportHeadingsCsv.Enabled = hasSuccessfulResults
        bbiCopyHeadingsMd.Enabled = hasResults
        bbiExportWordsCsv.Enabled = hasWordFrequencies
        bbiCopyWordsTsv.Enabled = hasWordFrequencies
        bbiSaveOutline.Enabled = hasOutlineDraft
        bbiCopyOutline.Enabled = hasOutlineDraft
        bbiRegenerateOutline.Enabled = hasSuccessfulResults
        bbiExpandAllHeadings.Enabled = hasTreeNodes
        bbiCollapseAllHeadings.Enabled = hasTreeNodes
        bbiBarExpandHeadings.Enabled = hasTreeNodes
        bbiBarCollapseHeadings.Enabled = hasTreeNodes

        ' Restoring excluded sites and resetting excluded words depend only on whether those
        ' collections have entries, not on the busy state.
        Dim hasExcludedSites = _excludedSiteUrls.Count > 0
        bbiTabRestoreExcludedSites.Enabled = hasExcludedSites
        bbiCtxCompRestoreExcludedSites.Enabled = hasExcludedSites

        Dim hasCustomExcludedWords = _customExcludedWords.Count > 0
        bbiTabResetExcludedWords.Enabled = hasCustomExcludedWords
        bbiCtxWordResetExclusions.Enabled = hasCustomExcludedWords

        ' The context menus are refreshed last. They set some of the same items again and also
        ' update their captions with the current counts.
        UpdateComparisonContextAvailability()
        UpdateHeadingsContextAvailability()
        UpdateWordFreqContextAvailability()
    End Sub

    ''' <summary>
    ''' Every output is reset up front, so callers see an empty URL and False navigation flags on
    ''' every failure path. The function returns True only when CoreWebView2 exists and could be
    ''' read.
    ''' </summary>
    Private Function TryReadBrowserState(ByRef sourceUrl As String, ByRef canGoBack As Boolean, ByRef canGoForward As Boolean) As Boolean
        sourceUrl = String.Empty
        canGoBack = False
        canGoForward = False

        If Not _isWebViewReady OrElse _webView Is Nothing Then
            Return False
        End If

        Try
            Dim core = _webView.CoreWebView2
            If core Is Nothing Then
                Return False
            End If

            ' A Nothing source is turned into an empty string, so later string checks never
            ' receive Nothing.
            sourceUrl = If(core.Source, String.Empty)
            canGoBack = core.CanGoBack
            canGoForward = core.CanGoForward
            Return True
        Catch
            _isWebViewReady = False
            sourceUrl = String.Empty
            canGoBack = False
            canGoForward = False
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Enables comparison-row commands from the focused row. A focused row that isn't a
    ''' SerpPageResult is treated as no selection, and URL commands additionally need a non-blank
    ''' URL.
    ''' </summary>
    Private Sub UpdateComparisonContextAvailability()
        Dim result = TryCast(viewComparison.GetFocusedRow(), SerpPageResult)
        Dim hasResult = result IsNot Nothing
        Dim hasUrl = hasResult AndAlso Not String.IsNullOrWhiteSpace(result.Url)

        bbiCtxCompShowDetail.Enabled = hasResult
        bbiCtxCompOpenUrl.Enabled = hasUrl
        bbiCtxCompCopyUrl.Enabled = hasUrl
        bbiCtxCompCopyTitle.Enabled = hasResult
        ' Copying one site's headings needs a successful page with at least one heading, so a
        ' failed or empty page keeps the item disabled.
        bbiCtxCompCopySiteHeadingsMd.Enabled = hasResult AndAlso result.IsSuccess AndAlso result.Headings.Count > 0
        bbiCtxCompExcludeSite.Enabled = hasResult

        Dim hasExcludedSites = _excludedSiteUrls.Count > 0
        bbiCtxCompRestoreExcludedSites.Enabled = hasExcludedSites
        ' The caption shows the exclusion count when it is above zero: with 3 excluded sites it
        ' reads "除外したサイトをすべて復元 (3件)", and with none it has no count.
        bbiCtxCompRestoreExcludedSites.Caption = If(hasExcludedSites, $"除外したサイトをすべて復元 ({_excludedSiteUrls.Count}件)", "除外したサイトをすべて復元")
    End Sub

    ''' <summary>
    ''' Enables heading-tree commands from the focused node. Text commands only need a node, while
    ''' URL commands need the node's "Url" field to hold a non-blank string.
    ''' </summary>
    Private Sub UpdateHeadingsContextAvailability()
        Dim focusedNode = treeHeadings.FocusedNode
        Dim hasNode = focusedNode IsNot Nothing
        ' TryCast yields Nothing for nodes whose Url field is missing or not a string, and the
        ' open and copy URL items then stay disabled.
        Dim url = If(hasNode, TryCast(focusedNode.GetValue("Url"), String), String.Empty)

        bbiCtxTreeCopyText.Enabled = hasNode
        bbiCtxTreeCopyNodeMd.Enabled = hasNode
        bbiCtxTreeOpenUrl.Enabled = Not String.IsNullOrWhiteSpace(url)
        bbiCtxTreeCopyUrl.Enabled = Not String.IsNullOrWhiteSpace(url)
    End Sub

    ''' <summary>
    ''' Row-level commands follow the focused ranking row. Copying the top 20 depends only on the
    ''' whole frequency list having entries, so it works with no row focused.
    ''' </summary>
    Private Sub UpdateWordFreqContextAvailability()
        Dim focusedRow = TryCast(viewWordFreq.GetFocusedRow(), WordFrequencyItem)
        Dim hasRow = focusedRow IsNot Nothing

        bbiCtxWordCopyWord.Enabled = hasRow
        bbiCtxWordCopyTop20.Enabled = _currentWordFreqs.Count > 0
        bbiCtxWordSearchInTree.Enabled = hasRow
        bbiCtxWordExclude.Enabled = hasRow

        Dim hasCustomExcludedWords = _customExcludedWords.Count > 0
        bbiCtxWordResetExclusions.Enabled = hasCustomExcludedWords
        ' Like the site-restore caption, this appends the count of custom excluded words only when
        ' there is at least one.
        bbiCtxWordResetExclusions.Caption = If(hasCustomExcludedWords, $"除外語をすべてリセット ({_customExcludedWords.Count}件)", "除外語をすべてリセット")
    End Sub

    ''' <summary>
    ''' Switching the source tab changes which input the active-analysis command looks at, so all
    ''' commands are recomputed.
    ''' </summary>
    Private Sub tabSource_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles tabSource.SelectedPageChanged
        UpdateCommandAvailability()
    End Sub

    Private Sub txtKeyword_EditValueChanged(sender As Object, e As EventArgs) Handles txtKeyword.EditValueChanged
        UpdateCommandAvailability()
    End Sub

    Private Sub txtManualUrls_EditValueChanged(sender As Object, e As EventArgs) Handles txtManualUrls.EditValueChanged
        UpdateCommandAvailability()
    End Sub

    ''' <summary>
    ''' A focus change only affects its own context menu, so only that updater runs, not the full
    ''' recompute.
    ''' </summary>
    Private Sub viewComparison_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles viewComparison.FocusedRowChanged
        UpdateComparisonContextAvailability()
    End Sub

    Private Sub treeHeadings_FocusedNodeChanged(sender As Object, e As FocusedNodeChangedEventArgs) Handles treeHeadings.FocusedNodeChanged
        UpdateHeadingsContextAvailability()
    End Sub

    Private Sub viewWordFreq_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles viewWordFreq.FocusedRowChanged
        UpdateWordFreqContextAvailability()
    End Sub

    ''' <summary>
    ''' The toolbar captions are switched before availability is recomputed, so the generic
    ''' Save/Copy items show the new tab's label with the matching enabled state.
    ''' </summary>
    Private Sub tabResults_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles tabResults.SelectedPageChanged
        UpdateToolbarForActiveResultTab()
        UpdateCommandAvailability()
    End Sub

    ''' <summary>
    ''' Repurposes the two generic toolbar items for the selected result tab by rewriting their
    ''' caption, hint and icon. The Else branch covers the outline tab and any page not matched
    ''' above.
    ''' </summary>
    Private Sub UpdateToolbarForActiveResultTab()
        If tabResults.SelectedTabPage Is pageComparison Then
            bbiSaveCurrentTab.Caption = "一覧をCSV保存"
            bbiSaveCurrentTab.Hint = "一覧比較テーブルをExcelでそのまま開けるCSVファイルとして保存します。"
            SetBarItemIcon(bbiSaveCurrentTab, "csv", SvgIconProvider.HexAccentTeal)
            bbiCopyCurrentTab.Caption = "表コピー"
            bbiCopyCurrentTab.Hint = "一覧比較テーブルをExcel貼付用の形式でコピーします。"
            SetBarItemIcon(bbiCopyCurrentTab, "copy", SvgIconProvider.HexStandard)
        ElseIf tabResults.SelectedTabPage Is pageHeadings Then
            bbiSaveCurrentTab.Caption = "見出しCSV保存"
            bbiSaveCurrentTab.Hint = "全サイトのH1〜H3見出し一覧をCSVファイルとして保存します。"
            SetBarItemIcon(bbiSaveCurrentTab, "csv", SvgIconProvider.HexAccentTeal)
            bbiCopyCurrentTab.Caption = "Markdownコピー"
            bbiCopyCurrentTab.Hint = "全サイトのH1〜H3見出し階層をMarkdown形式でコピーします。"
            SetBarItemIcon(bbiCopyCurrentTab, "markdown", SvgIconProvider.HexAccentBlue)
        ElseIf tabResults.SelectedTabPage Is pageWordFreq Then
            bbiSaveCurrentTab.Caption = "頻出語CSV保存"
            bbiSaveCurrentTab.Hint = "頻出語（共起語候補）TOP50ランキングをCSVファイルとして保存します。"
            SetBarItemIcon(bbiSaveCurrentTab, "csv", SvgIconProvider.HexAccentTeal)
            bbiCopyCurrentTab.Caption = "ランキングコピー"
            bbiCopyCurrentTab.Hint = "頻出語ランキングをExcel貼付用の形式でコピーします。"
            SetBarItemIcon(bbiCopyCurrentTab, "copy", SvgIconProvider.HexStandard)
        Else
            bbiSaveCurrentTab.Caption = "構成案を保存"
            bbiSaveCurrentTab.Hint = "記事構成案たたき台をMarkdownまたはテキストファイルとして保存します。"
            SetBarItemIcon(bbiSaveCurrentTab, "save", SvgIconProvider.HexAccentTeal)
            bbiCopyCurrentTab.Caption = "構成案コピー"
            bbiCopyCurrentTab.Hint = "記事構成案たたき台の全文をコピーします。"
            SetBarItemIcon(bbiCopyCurrentTab, "copy", SvgIconProvider.HexStandard)
        End If
    End Sub

    Private Sub bbiSettings_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiSettings.ItemClick
        OpenSettingsDialog()
    End Sub

    ''' <summary>
    ''' Routes the generic Save command to the export for the visible tab, using the same tab order
    ''' as the availability logic.
    ''' </summary>
    Private Sub bbiSaveCurrentTab_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiSaveCurrentTab.ItemClick
        If tabResults.SelectedTabPage Is pageComparison Then
            ExportComparisonCsv()
        ElseIf tabResults.SelectedTabPage Is pageHeadings Then
            ExportHeadingsCsv()
        ElseIf tabResults.SelectedTabPage Is pageWordFreq Then
            ExportWordsCsv()
        Else
            SaveOutlineDraft()
        End If
    End Sub

    ''' <summary>
    ''' Routes the generic Copy command to the copy routine for the visible tab. The headings tab
    ''' copies Markdown, while the comparison and word tabs copy tab-separated text.
    ''' </summary>
    Private Sub bbiCopyCurrentTab_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopyCurrentTab.ItemClick
        If tabResults.SelectedTabPage Is pageComparison Then
            CopyComparisonTsv()
        ElseIf tabResults.SelectedTabPage Is pageHeadings Then
            CopyHeadingsMarkdown()
        ElseIf tabResults.SelectedTabPage Is pageWordFreq Then
            CopyWordsTsv()
        Else
            CopyOutlineDraft()
        End If
    End Sub

    ''' <summary>
    ''' The dedicated export and copy commands below call the same routines as the generic ones, but
    ''' they work no matter which result tab is visible.
    ''' </summary>
    Private Sub bbiExportComparisonCsv_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiExportComparisonCsv.ItemClick
        ExportComparisonCsv()
    End Sub

    Private Sub bbiExportHeadingsCsv_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiExportHeadingsCsv.ItemClick
        ExportHeadingsCsv()
    End Sub

    Private Sub bbiExportWordsCsv_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiExportWordsCsv.ItemClick
        ExportWordsCsv()
    End Sub

    Private Sub bbiSaveOutline_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiSaveOutline.ItemClick
        SaveOutlineDraft()
    End Sub

    Private Sub bbiExit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiExit.ItemClick
        Close()
    End Sub

    ''' <summary>
    ''' The Google search tab is selected before navigating, so the browser page is visible when the
    ''' search loads.
    ''' </summary>
    Private Sub bbiGoogleSearch_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiGoogleSearch.ItemClick
        tabSource.SelectedTabPage = pageGoogleSearch
        NavigateGoogleSearch()
    End Sub

    Private Sub bbiCancelAnalysis_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCancelAnalysis.ItemClick
        CancelRunningAnalysis()
    End Sub

    Private Sub bbiCopyComparisonTsv_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopyComparisonTsv.ItemClick
        CopyComparisonTsv()
    End Sub

    Private Sub bbiCopyHeadingsMd_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopyHeadingsMd.ItemClick
        CopyHeadingsMarkdown()
    End Sub

    Private Sub bbiCopyWordsTsv_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopyWordsTsv.ItemClick
        CopyWordsTsv()
    End Sub

    Private Sub bbiCopyOutline_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopyOutline.ItemClick
        CopyOutlineDraft()
    End Sub

    ''' <summary>
    ''' The ribbon paste, clean and clear commands first switch to the manual-URL tab so their
    ''' effect is visible. The bar versions leave the selected tab as it is.
    ''' </summary>
    Private Sub bbiPasteUrls_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiPasteUrls.ItemClick
        tabSource.SelectedTabPage = pageManualUrls
        PasteUrlsFromClipboard()
    End Sub

    Private Sub bbiBarPasteUrls_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiBarPasteUrls.ItemClick
        PasteUrlsFromClipboard()
    End Sub

    Private Sub bbiCleanUrls_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCleanUrls.ItemClick
        tabSource.SelectedTabPage = pageManualUrls
        CleanManualUrls()
    End Sub

    Private Sub bbiBarCleanUrls_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiBarCleanUrls.ItemClick
        CleanManualUrls()
    End Sub

    Private Sub bbiClearUrls_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiClearUrls.ItemClick
        tabSource.SelectedTabPage = pageManualUrls
        ClearManualUrls()
    End Sub

    Private Sub bbiBarClearUrls_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiBarClearUrls.ItemClick
        ClearManualUrls()
    End Sub

    Private Sub bbiShowTabComparison_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiShowTabComparison.ItemClick
        tabResults.SelectedTabPage = pageComparison
    End Sub

    Private Sub bbiShowTabHeadings_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiShowTabHeadings.ItemClick
        tabResults.SelectedTabPage = pageHeadings
    End Sub

    Private Sub bbiShowTabWordFreq_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiShowTabWordFreq.ItemClick
        tabResults.SelectedTabPage = pageWordFreq
    End Sub

    Private Sub bbiShowTabOutline_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiShowTabOutline.ItemClick
        tabResults.SelectedTabPage = pageOutline
    End Sub

    ''' <summary>
    ''' The ribbon expand and collapse commands bring the headings tab forward first. The bar
    ''' versions below act on the tree in place.
    ''' </summary>
    Private Sub bbiExpandAllHeadings_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiExpandAllHeadings.ItemClick
        tabResults.SelectedTabPage = pageHeadings
        treeHeadings.ExpandAll()
    End Sub

    Private Sub bbiCollapseAllHeadings_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCollapseAllHeadings.ItemClick
        tabResults.SelectedTabPage = pageHeadings
        treeHeadings.CollapseAll()
    End Sub

    Private Sub bbiBarExpandHeadings_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiBarExpandHeadings.ItemClick
        treeHeadings.ExpandAll()
    End Sub

    Private Sub bbiBarCollapseHeadings_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiBarCollapseHeadings.ItemClick
        treeHeadings.CollapseAll()
    End Sub

    ''' <summary>
    ''' The outline tab is shown before regenerating, and the footer confirms the regeneration
    ''' afterwards.
    ''' </summary>
    Private Sub bbiRegenerateOutline_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiRegenerateOutline.ItemClick
        tabResults.SelectedTabPage = pageOutline
        RegenerateOutlineDraft()
        SetFooterStatus("記事構成案たたき台を再生成しました。")
    End Sub

    Private Sub bbiOpenManual_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenManual.ItemClick
        OpenUrlInDefaultBrowser(OnlineManualUrl)
    End Sub

    Private Sub bbiCheckLatestVersion_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCheckLatestVersion.ItemClick
        OpenUrlInDefaultBrowser(LatestVersionUrl)
    End Sub

    Private Sub bbiOpenOfficialSite_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenOfficialSite.ItemClick
        OpenUrlInDefaultBrowser(OfficialSiteUrl)
    End Sub

    ''' <summary>
    ''' The credit link opens the same site as the official-site command.
    ''' </summary>
    Private Sub bbiCreditLink_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCreditLink.ItemClick
        OpenUrlInDefaultBrowser(OfficialSiteUrl)
    End Sub

    Private Sub bbiAbout_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiAbout.ItemClick
        ' Using disposes the dialog once the modal ShowDialog call returns.
        Using aboutDialog = New AboutForm()
            aboutDialog.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Back and forward check the ready flag and the WebView's own history flag again at click time
    ''' before navigating.
    ''' </summary>
    Private Sub bbiBrowserBack_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiBrowserBack.ItemClick
        If _isWebViewReady AndAlso _webView.CoreWebView2.CanGoBack Then
            _webView.CoreWebView2.GoBack()
        End If
    End Sub

    Private Sub bbiBrowserForward_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiBrowserForward.ItemClick
        If _isWebViewReady AndAlso _webView.CoreWebView2.CanGoForward Then
            _webView.CoreWebView2.GoForward()
        End If
    End Sub

    ''' <summary>
    ''' Before reloading, network availability is checked. When offline, the footer status and a
    ''' warning dialog explain the problem, and the current page is left untouched.
    ''' </summary>
    Private Sub bbiBrowserReload_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiBrowserReload.ItemClick
        If _isWebViewReady Then
            If Not ErrorMessageHelper.IsNetworkAvailable() Then
                SetFooterStatus("オフライン状態のためページを再読み込みできません。")
                XtraMessageBox.Show(Me, ErrorMessageHelper.BuildOfflineGuidanceMessage("ページの再読み込み"), "オフラインエラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                _webView.CoreWebView2.Reload()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ignored while saved settings are being restored, so loading settings doesn't write them back
    ''' or trigger recalculation. When the sender isn't a CheckEdit, the value comes from
    ''' IsExcludeSearchQueryChecked.
    ''' </summary>
    Private Sub riExcludeSearchQuery_CheckedChanged(sender As Object, e As EventArgs) Handles riExcludeSearchQuery.CheckedChanged
        If _isRestoringSettings Then Return
        Dim chkEdit = TryCast(sender, DevExpress.XtraEditors.CheckEdit)
        Dim isChecked = If(chkEdit IsNot Nothing, chkEdit.Checked, IsExcludeSearchQueryChecked)
        beiExcludeSearchQuery.EditValue = isChecked
        _userSettings.ExcludeSearchQuery = isChecked
        ' Word frequencies and the outline are rebuilt only when results exist, because the
        ' exclusion changes which words are counted.
        If _currentResults.Count > 0 Then RefreshWordFrequencyAndOutline()
    End Sub

    ''' <summary>
    ''' A SelectedIndex of -1 means nothing is selected, and the handler then does nothing.
    ''' Otherwise the index is saved to user settings, and only the outline is regenerated, since
    ''' the format does not affect word counts.
    ''' </summary>
    Private Sub riOutlineFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles riOutlineFormat.SelectedIndexChanged
        If _isRestoringSettings Then Return
        Dim cboEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If cboEdit IsNot Nothing AndAlso cboEdit.SelectedIndex >= 0 Then
            beiOutlineFormat.EditValue = cboEdit.SelectedItem
            _userSettings.LastOutlineFormatIndex = cboEdit.SelectedIndex
            If _currentResults.Count > 0 Then RegenerateOutlineDraft()
        End If
    End Sub

    ''' <summary>
    ''' Passing Nothing does nothing, and otherwise the page is shown in a modal detail dialog that
    ''' is disposed after it closes.
    ''' </summary>
    Private Sub ShowSiteHeadingDetail(page As SerpPageResult)
        If page Is Nothing Then Return

        Using dialog = New SiteHeadingDetailDialog(page)
            dialog.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Only row and column menus are replaced with the custom popup, and other menu types keep the
    ''' grid's default handling.
    ''' </summary>
    Private Sub viewComparison_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles viewComparison.PopupMenuShowing
        If e.MenuType <> GridMenuType.Row AndAlso e.MenuType <> GridMenuType.Column Then
            Return
        End If
        Dim hitInfo = viewComparison.CalcHitInfo(e.Point)
        ' Right-clicking a data row focuses it first, so the context commands act on the clicked
        ' row. Negative row handles are skipped.
        If hitInfo.InRow AndAlso hitInfo.RowHandle >= 0 Then
            viewComparison.FocusedRowHandle = hitInfo.RowHandle
        End If
        UpdateCommandAvailability()
        ' The built-in grid menu is suppressed, and the custom popup opens at the click point
        ' converted from grid coordinates to screen coordinates.
        e.Allow = False
        popupComparison.ShowPopup(gridComparison.PointToScreen(e.Point))
    End Sub

    ''' <summary>
    ''' The state is refreshed again whenever the popup opens, including when it is opened by a
    ''' route other than the right-click handler above.
    ''' </summary>
    Private Sub popupComparison_BeforePopup(sender As Object, e As CancelEventArgs) Handles popupComparison.BeforePopup
        UpdateCommandAvailability()
    End Sub

    ''' <summary>
    ''' Uses the focused row, which the right-click handler has already moved to the clicked row,
    ''' and does nothing if no SerpPageResult is focused.
    ''' </summary>
    Private Sub bbiCtxCompShowDetail_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCtxCompShowDetail.ItemClick
        Dim page = TryCast(viewComparison.GetFocusedRow(), SerpPageResult)
        If page IsNot Nothing Then ShowSiteHeadingDetail(page)
    End Sub

End Class
