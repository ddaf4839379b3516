' Sets up the main window's lifetime: construction, loading, DPI changes and closing, plus user
' settings kept between sessions. It also builds the toolbar icons, tooltips, cell fonts and the
' comparison grid's columns. The constructor runs the setup steps in a fixed order: fonts are
' created before sizing assigns them to the tooltip controller, and settings are loaded before the
' toolbar text that depends on them is built. Load restores the saved bounds and then the splitter
' ratio, which needs the restored width. While values are pushed into controls by code,
' _isRestoringSettings stays raised, and closing writes everything back before the cancellation
' tokens, analyzer and fonts are released.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports SerpHeadingAnalyzer.Models
Imports SerpHeadingAnalyzer.Services

Partial Public Class MainForm
    Inherits XtraForm

    ' ==================== パレット色 ====================

    Private Shared ReadOnly ColorPrimaryMain As Color = Color.FromArgb(27, 58, 92)
    Private Shared ReadOnly ColorAccentBlue As Color = Color.FromArgb(59, 110, 165)
    Private Shared ReadOnly ColorTextSecondary As Color = Color.FromArgb(71, 85, 105)
    ''' <summary>
    ''' Error, warning and OK states are declared in pairs, a text color and a background color for
    ''' each state.
    ''' </summary>
    Private Shared ReadOnly ColorStatusErrorText As Color = Color.FromArgb(185, 28, 28)
    Private Shared ReadOnly ColorStatusErrorBg As Color = Color.FromArgb(254, 242, 242)
    Private Shared ReadOnly ColorStatusWarnText As Color = Color.FromArgb(180, 83, 9)
    Private Shared ReadOnly ColorStatusWarnBg As Color = Color.FromArgb(255, 251, 235)
    Private Shared ReadOnly ColorStatusOkText As Color = Color.FromArgb(15, 118, 110)
    Private Shared ReadOnly ColorStatusOkBg As Color = Color.FromArgb(240, 253, 250)

    ' ==================== 状態フィールド ====================

    Private _pageAnalyzer As PageAnalyzerService = New PageAnalyzerService()
    Private _wordFrequencyService As WordFrequencyService = New WordFrequencyService()
    ''' <summary>
    ''' Holds every analyzed page. When the settings dialog closes with OK, filters are reapplied
    ''' only if this list has entries.
    ''' </summary>
    Private _allAnalyzedResults As List(Of SerpPageResult) = New List(Of SerpPageResult)()
    ''' <summary>
    ''' Site URLs are compared ignoring case, so the same URL in different casing counts as one
    ''' excluded site.
    ''' </summary>
    Private _excludedSiteUrls As HashSet(Of String) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private _currentResults As List(Of SerpPageResult) = New List(Of SerpPageResult)()
    Private _currentStats As SerpSummaryStats = New SerpSummaryStats()
    Private _currentWordFreqs As List(Of WordFrequencyItem) = New List(Of WordFrequencyItem)()
    ''' <summary>
    ''' Built from the settings in ApplyUserSettingsToServices and written back, sorted, by
    ''' SyncCustomExcludedWordsToSettings. Words that differ only in case count as one entry.
    ''' </summary>
    Private _customExcludedWords As HashSet(Of String) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private _currentKeyword As String = String.Empty
    ''' <summary>
    ''' Starts as a default instance so the field is usable before LoadAndApplyUserSettings replaces
    ''' it with the stored settings.
    ''' </summary>
    Private _userSettings As UserAppSettings = New UserAppSettings()

    ' ==================== ライフサイクル ====================

    Public Sub New()
        InitializeComponent()

        ' アイコン適用
        Dim formIcon = AppIconHelper.LoadAppIcon()
        ' The helper can return Nothing; in that case the form keeps whatever icon it already had.
        If formIcon IsNot Nothing Then
            Me.Icon = formIcon
        End If

        ' Must come before ApplyDpiSafeSizing, which assigns _tooltipFont and _tooltipTitleFont to
        ' the tooltip controller.
        InitializeCellFonts()
        ApplySvgIcons()
        ConfigureAllTooltips()
        ConfigureContextMenus()
        ' The grid columns must exist before ApplyDpiSafeSizing, because it scales column widths
        ' by field name and skips any column it cannot find.
        ConfigureComparisonGrid()
        ConfigureHeadingTree()
        ConfigureWordFrequencyGrid()
        ' Runs before the toolbar and summary updates so the tab index, outline format and hint
        ' captions already reflect the saved state.
        LoadAndApplyUserSettings()
        ' Sizing is repeated in Load and on DpiChanged because the scale and the working area both
        ' come from the screen the form is currently on.
        ApplyDpiSafeSizing()
        UpdateToolbarForActiveResultTab()
        UpdateSummaryBarText()
        UpdateCommandAvailability()
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ApplyDpiSafeSizing()

        ' Raised while the saved bounds are applied, so code that checks _isRestoringSettings can
        ' tell this resize or move apart from one the user made. Finally lowers the flag even if
        ' the restore throws.
        _isRestoringSettings = True
        Try
            FormLocationHelper.RestoreMainFormBounds(Me, _userSettings, 1020, 760)
        Finally
            _isRestoringSettings = False
        End Try

        ' Runs after the bounds are restored because the saved ratio is multiplied by
        ' splitMain.Width, which depends on the restored size.
        ApplySavedSplitterPosition()
        UpdateCommandAvailability()
    End Sub

    Private Sub MainForm_DpiChanged(sender As Object, e As DpiChangedEventArgs) Handles MyBase.DpiChanged
        ApplyDpiSafeSizing()
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Settings are saved first, while the controls still hold the values being persisted.
        SaveCurrentUserSettings()

        If _extractionCts IsNot Nothing Then
            ' The extraction token is only cancelled here. The analysis token below is also
            ' disposed and cleared. Errors from either are swallowed so closing continues.
            Try : _extractionCts.Cancel() : Catch : End Try
        End If
        If _analysisCts IsNot Nothing Then
            Try
                _analysisCts.Cancel()
                _analysisCts.Dispose()
            Catch
            End Try
            _analysisCts = Nothing
        End If
        ' The analyzer and the cell fonts are released before the base handler runs.
        _pageAnalyzer.Dispose()
        DisposeCellFonts()
        MyBase.OnFormClosing(e)
    End Sub

    ' ==================== ツールバー編集値ヘルパー ====================

    Private Property IsExcludeSearchQueryChecked() As Boolean
        Get
            ' A missing value or one that Convert.ToBoolean rejects both read as unchecked, so the
            ' getter never throws.
            If beiExcludeSearchQuery.EditValue Is Nothing Then Return False
            Try
                Return Convert.ToBoolean(beiExcludeSearchQuery.EditValue)
            Catch
                Return False
            End Try
        End Get
        Set(value As Boolean)
            ' Writing EditValue can raise the editor's change events. For that reason
            ' ApplyUserSettingsToServices sets this property only while _isRestoringSettings is
            ' raised.
            beiExcludeSearchQuery.EditValue = value
        End Set
    End Property

    Private Property SelectedOutlineFormatIndex() As Integer
        Get
            ' Only an exact ordinal match with OutlineFormatPlainText gives 1. Nothing is treated
            ' as the Markdown text, and any other text also gives 0.
            If String.Equals(If(beiOutlineFormat.EditValue IsNot Nothing, beiOutlineFormat.EditValue.ToString(), OutlineFormatMarkdownText), OutlineFormatPlainText, StringComparison.Ordinal) Then
                Return 1
            End If
            Return 0
        End Get
        Set(value As Integer)
            ' The setter maps 1 to the plain-text entry and every other value, including
            ' out-of-range ones, to Markdown.
            beiOutlineFormat.EditValue = If(value = 1, OutlineFormatPlainText, OutlineFormatMarkdownText)
        End Set
    End Property

    ' ==================== 設定管理 ====================

    Private Sub LoadAndApplyUserSettings()
        ' Stays raised for the whole load, so change handlers fired by the assignments below can
        ' see that the values come from saved settings.
        _isRestoringSettings = True
        Try
            _userSettings = UserSettingsService.Load(Nothing)
            ' Manual start position lets the bounds restored in Load decide where the window
            ' appears, instead of the designer's start position.
            Me.StartPosition = FormStartPosition.Manual

            ' A saved index outside the current page range is ignored. For example, a saved 5 with
            ' two tab pages leaves the designer's tab selected.
            If _userSettings.LastSourceTabIndex >= 0 AndAlso _userSettings.LastSourceTabIndex < tabSource.TabPages.Count Then
                tabSource.SelectedTabPageIndex = _userSettings.LastSourceTabIndex
            End If
            ' Any stored value other than 1 becomes 0 (Markdown), so a corrupted value cannot
            ' select a format that does not exist.
            SelectedOutlineFormatIndex = If(_userSettings.LastOutlineFormatIndex = 1, 1, 0)

            ApplyUserSettingsToServices()
            UpdateExcludedWordsUi()
        Finally
            _isRestoringSettings = False
        End Try
    End Sub

    ''' <summary>
    ''' Pushes the settings into the analyzer, the exclusion set, the toolbar check box and
    ''' captions. Both startup and the settings dialog call it.
    ''' </summary>
    Private Sub ApplyUserSettingsToServices()
        If _userSettings Is Nothing Then _userSettings = New UserAppSettings()
        _pageAnalyzer.RequestTimeoutSeconds = _userSettings.RequestTimeoutSeconds
        _pageAnalyzer.MaxConcurrency = _userSettings.MaxConcurrency
        _pageAnalyzer.RequestIntervalMs = _userSettings.RequestIntervalMs

        ' Replaces the set rather than merging into it. Entries are trimmed, blank ones are
        ' skipped, and case variants collapse. For example, " SEO", "seo" and "" leave the single
        ' entry "SEO".
        _customExcludedWords.Clear()
        If _userSettings.CustomExcludedWords IsNot Nothing Then
            For Each w In _userSettings.CustomExcludedWords
                If Not String.IsNullOrWhiteSpace(w) Then _customExcludedWords.Add(w.Trim())
            Next
        End If

        ' Keeps the caller's flag value and restores it afterwards. During
        ' LoadAndApplyUserSettings the flag is already True, and resetting it to False here would
        ' clear it in the middle of that load.
        Dim wasRestoring = _isRestoringSettings
        _isRestoringSettings = True
        Try
            Me.IsExcludeSearchQueryChecked = _userSettings.ExcludeSearchQuery
        Finally
            _isRestoringSettings = wasRestoring
        End Try

        ' The hint and the caption include the current top count, so they are rebuilt every time
        ' settings are applied.
        Dim topCount = GetSelectedTopCount()
        bbiRunActiveAnalysis.Hint = $"現在選択中の左パネル（Google検索：上位{topCount}件 または URL一括貼り付け）で一括解析を開始します。"
        bbiAnalyzeSerp.Caption = $"表示中の上位{topCount}サイトを一括解析"
    End Sub

    Private Sub SyncCustomExcludedWordsToSettings()
        If _userSettings IsNot Nothing Then
            ' Stores a sorted copy that ignores case, so a set of {"b", "A"} is saved as ["A",
            ' "b"] and the saved order stays stable between runs.
            _userSettings.CustomExcludedWords = _customExcludedWords.OrderBy(Function(w) w, StringComparer.OrdinalIgnoreCase).ToList()
        End If
    End Sub

    Private Sub ApplySavedSplitterPosition()
        ' A zero width means the control has no real size yet; multiplying by the ratio would give
        ' a meaningless position.
        If splitMain.Width <= 0 Then Return
        Dim ratio = If(_userSettings IsNot Nothing, _userSettings.SplitterRatio, 0.42)
        ' Ratios outside 0.25 to 0.7 fall back to 0.42.
        If ratio < 0.25 OrElse ratio > 0.7 Then ratio = 0.42
        Dim targetPosition = CInt(splitMain.Width * ratio)
        Dim leftMin = ScalePx(splitMain.Panel1.MinSize)
        Dim rightMin = ScalePx(splitMain.Panel2.MinSize)
        ' Panel minimums are stored in 96-DPI units and scaled here. Example at scale 1: width
        ' 1000, minimums 300 and 440, so maxPos is 560. A ratio of 0.42 gives position 420, while
        ' 0.7 gives 700, which is clamped to 560.
        Dim maxPos = Math.Max(leftMin, splitMain.Width - rightMin)
        splitMain.SplitterPosition = Math.Max(leftMin, Math.Min(maxPos, targetPosition))
    End Sub

    Private Sub SaveCurrentUserSettings()
        ' Everything is inside Try, and the TrySave error text is discarded, so a failed save can
        ' never block the window from closing.
        Try
            FormLocationHelper.SaveMainFormBounds(Me, _userSettings)
            If splitMain.Width > 0 Then
                ' Both operands are Integer, but VB's / returns Double, so position 420 in width
                ' 1000 is stored as 0.42. The width check avoids division by zero.
                _userSettings.SplitterRatio = splitMain.SplitterPosition / splitMain.Width
            End If
            _userSettings.LastSourceTabIndex = tabSource.SelectedTabPageIndex
            _userSettings.LastOutlineFormatIndex = SelectedOutlineFormatIndex
            _userSettings.ExcludeSearchQuery = Me.IsExcludeSearchQueryChecked
            SyncCustomExcludedWordsToSettings()
            Dim err As String = String.Empty
            UserSettingsService.TrySave(_userSettings, err, Nothing)
        Catch
        End Try
    End Sub

    Private Sub RememberLastSaveDirectory(filePath As String)
        Try
            ' GetDirectoryName returns Nothing for a root path and throws on malformed paths. Both
            ' cases end without changing the settings.
            Dim directoryPath = Path.GetDirectoryName(filePath)
            If Not String.IsNullOrEmpty(directoryPath) AndAlso Directory.Exists(directoryPath) Then
                ' The folder is saved right away instead of at closing, so it survives even if the
                ' app ends without a normal close.
                _userSettings.LastSaveDirectory = directoryPath
                Dim err As String = String.Empty
                UserSettingsService.TrySave(_userSettings, err, Nothing)
            End If
        Catch
        End Try
    End Sub

    Private Sub OpenSettingsDialog()
        ' Copies the live check box and exclusion words into the settings first, so the dialog
        ' opens with what the user currently sees.
        _userSettings.ExcludeSearchQuery = Me.IsExcludeSearchQueryChecked
        SyncCustomExcludedWordsToSettings()
        Using dlg As New SettingsDialog(_userSettings)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                dlg.ApplyTo(_userSettings)
                ' On OK the edited settings are pushed back to the services and saved. With
                ' Cancel, only the sync done above remains, and it matches the current UI.
                ApplyUserSettingsToServices()
                UpdateExcludedWordsUi()
                Dim err As String = String.Empty
                UserSettingsService.TrySave(_userSettings, err, Nothing)
                ' The filters are reapplied so that changed exclusion words or the search-query
                ' option take effect on results that are already shown.
                If _allAnalyzedResults.Count > 0 Then ApplyActiveResultFiltersAndBind()

                SetFooterStatus($"詳細設定を保存しました（上限：上位{GetSelectedTopCount()}件／最大待ち時間：{_userSettings.RequestTimeoutSeconds}秒／同時読み込み：{_userSettings.MaxConcurrency}件）。")
                UpdateCommandAvailability()
            End If
        End Using
    End Sub

    ' ==================== DPI対応サイズ調整 ====================

    Private Function GetDpiScale() As Single
        Return CSng(FormLocationHelper.GetDpiScale(Me))
    End Function

    Private Function ScalePx(pxAt96Dpi As Integer) As Integer
        ' Multiplies and rounds with CInt, with a minimum of 1. For example, 300 at scale 1.5
        ' gives 450, and 0 gives 1.
        Return Math.Max(1, CInt(pxAt96Dpi * GetDpiScale()))
    End Function

    Private Sub ApplyDpiSafeSizing()
        Dim scale = GetDpiScale()
        Dim screenBounds = Screen.FromControl(Me).WorkingArea
        ' The limit is the scaled 900 px, capped at 92% of the working area but not below 640.
        ' Example at scale 1.5 on a 1366-wide area: ScalePx(900) is 1350 and 1366 × 0.92 rounds to
        ' 1257, so the minimum width is 1257.
        Dim minWidth = Math.Min(ScalePx(900), Math.Max(640, CInt(screenBounds.Width * 0.92)))
        Dim minHeight = Math.Min(ScalePx(640), Math.Max(460, CInt(screenBounds.Height * 0.92)))
        Me.MinimumSize = New Size(minWidth, minHeight)

        ' Converts the physical working width to 96-DPI units, because the panel minimums are
        ' stored unscaled and ApplySavedSplitterPosition scales them later.
        Dim logicalWorkWidth As Integer = CInt(screenBounds.Width / CDbl(scale))
        ' Example: a 1920-wide area at scale 1.25 is 1536 logical pixels, giving minimums of 300
        ' (from 384) and 440 (from 512). At 1024 logical pixels they become 256 and 341.
        splitMain.Panel1.MinSize = Math.Min(300, Math.Max(240, logicalWorkWidth \ 4))
        splitMain.Panel2.MinSize = Math.Min(440, Math.Max(320, logicalWorkWidth \ 3))

        ' These fonts come from InitializeCellFonts, which must already have run.
        tooltipController.Appearance.Font = _tooltipFont
        tooltipController.AppearanceTitle.Font = _tooltipTitleFont

        ' ボタン幅をフォントに合わせて自動調整（文字切れ防止）
        FormLocationHelper.EnsureButtonTextFits(btnGoogleSearch, Me, 22, 28, 108)

        ' The summary bar is one line high plus 14 scaled pixels, but never less than 34 scaled
        ' pixels. The wrapper adds 6 more pixels, which are used as its bottom padding.
        Dim singleLineHeight = MeasureSingleLineHeight(lblSummaryBar.Appearance.Font)
        Dim summaryTargetHeight = Math.Max(ScalePx(34), singleLineHeight + ScalePx(14))
        pnlSummaryWrapper.Height = summaryTargetHeight + ScalePx(6)
        pnlSummaryWrapper.Padding = New Padding(0, 0, 0, ScalePx(6))

        beiStatusProgress.EditWidth = 100
        beiExcludeSearchQuery.EditWidth = 212
        beiOutlineFormat.EditWidth = 168

        ' Column widths are rescaled on every call, so a DPI change replaces the old widths
        ' instead of compounding them.
        ApplyDpiGridColumnWidths(scale)
    End Sub

    Private Shared Function MeasureSingleLineHeight(f As Font) As Integer
        ' The sample mixes kana, a capital letter and a descender so the measured height covers
        ' Japanese text as well as Latin ascenders and descenders. The unbounded size keeps the
        ' text from wrapping.
        Return TextRenderer.MeasureText("あAg", f, New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.SingleLine).Height
    End Function

    Private Sub ApplyDpiGridColumnWidths(scale As Single)
        ' Widths are in 96-DPI pixels, keyed by field name with case-sensitive matching, and are
        ' the same values ConfigureComparisonGrid starts with.
        Dim compWidthsAt96 As New Dictionary(Of String, Integer)(StringComparer.Ordinal) From {
            {"Rank", 48}, {"StatusText", 82}, {"DisplayTitle", 230}, {"TitleCharCount", 92},
            {"BodyCharCount", 88}, {"ImageCount", 62}, {"H1Count", 42}, {"H2Count", 42}, {"H3Count", 42},
            {"MetaDescription", 220}, {"DescriptionCharCount", 82}, {"Domain", 140}, {"Url", 210}, {"ErrorMessage", 210}
        }
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In viewComparison.Columns
            Dim w As Integer = 0
            ' Columns whose field names are not in the table keep their current width. CInt rounds
            ' half to even, so 230 at 1.25 (287.5) becomes 288.
            If compWidthsAt96.TryGetValue(col.FieldName, w) Then col.Width = CInt(w * scale)
        Next

        Dim wordWidthsAt96 As New Dictionary(Of String, Integer)(StringComparer.Ordinal) From {
            {"Rank", 58}, {"Word", 190}, {"Category", 72}, {"SiteCoverageText", 118},
            {"SiteCoveragePercent", 98}, {"TotalOccurrences", 98}, {"HeadingOccurrences", 112}
        }
        ' The word-frequency grid uses the same lookup-and-scale rule as the comparison grid
        ' above.
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In viewWordFreq.Columns
            Dim w As Integer = 0
            If wordWidthsAt96.TryGetValue(col.FieldName, w) Then col.Width = CInt(w * scale)
        Next

        Dim treeWidthsAt96 As New Dictionary(Of String, Integer)(StringComparer.Ordinal) From {
            {"TagLabel", 114}, {"HeadingText", 370}, {"CharCount", 78}, {"Domain", 145}
        }
        ' Tree columns are scaled the same way, with their own width table.
        For Each col As DevExpress.XtraTreeList.Columns.TreeListColumn In treeHeadings.Columns
            Dim w As Integer = 0
            If treeWidthsAt96.TryGetValue(col.FieldName, w) Then col.Width = CInt(w * scale)
        Next
    End Sub

    ' ==================== SVGアイコン適用 ====================
    Private Sub ApplySvgIcons()
        ' Icon keys can be shared; for example, "csv" serves four save or export commands. The
        ' color constant marks each item's role.
        SetBarItemIcon(bbiExportComparisonCsv, "csv", SvgIconProvider.HexAccentTeal)
        SetBarItemIcon(bbiExportHeadingsCsv, "csv", SvgIconProvider.HexAccentTeal)
        SetBarItemIcon(bbiExportWordsCsv, "csv", SvgIconProvider.HexAccentTeal)
        SetBarItemIcon(bbiSaveOutline, "save", SvgIconProvider.HexAccentTeal)
        SetBarItemIcon(bbiExit, "exit", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiGoogleSearch, "search", SvgIconProvider.HexStandard)

        SetBarItemIcon(bbiAnalyzeSerp, "analyze", SvgIconProvider.HexAccentBlue)
        SetBarItemIcon(bbiPreviewExtractedUrls, "preview", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiAnalyzeManualUrls, "analyze", SvgIconProvider.HexAccentBlue)
        SetBarItemIcon(bbiRunActiveAnalysis, "analyze", SvgIconProvider.HexAccentBlue)
        ' Cancel and clear commands use the error color, and the exclusion commands further down
        ' use the warning color.
        SetBarItemIcon(bbiCancelAnalysis, "cancel", SvgIconProvider.HexError)
        SetBarItemIcon(bbiSettings, "settings", SvgIconProvider.HexStandard)

        SetBarItemIcon(bbiCopyComparisonTsv, "copy", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiCopyHeadingsMd, "markdown", SvgIconProvider.HexAccentBlue)
        SetBarItemIcon(bbiCopyWordsTsv, "copy", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiCopyOutline, "copy", SvgIconProvider.HexStandard)

        SetBarItemIcon(bbiPasteUrls, "paste", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiCleanUrls, "clean", SvgIconProvider.HexAccentTeal)
        SetBarItemIcon(bbiClearUrls, "trash", SvgIconProvider.HexError)

        SetBarItemIcon(bbiSaveCurrentTab, "csv", SvgIconProvider.HexAccentTeal)
        SetBarItemIcon(bbiCopyCurrentTab, "copy", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiShowTabComparison, "table", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiShowTabHeadings, "tree", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiShowTabWordFreq, "words", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiShowTabOutline, "document", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiExpandAllHeadings, "expand", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiCollapseAllHeadings, "collapse", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiRegenerateOutline, "refresh", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiOpenManual, "manual", SvgIconProvider.HexAccentBlue)
        SetBarItemIcon(bbiCheckLatestVersion, "update", SvgIconProvider.HexAccentTeal)
        SetBarItemIcon(bbiOpenOfficialSite, "external", SvgIconProvider.HexAccentBlue)
        SetBarItemIcon(bbiAbout, "info", SvgIconProvider.HexStandard)

        SetBarItemIcon(bbiBrowserBack, "arrow_left", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiBrowserForward, "arrow_right", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiBrowserReload, "refresh", SvgIconProvider.HexStandard)

        SetBarItemIcon(bbiBarPreviewUrls, "preview", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiBarPasteUrls, "paste", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiBarCleanUrls, "clean", SvgIconProvider.HexAccentTeal)
        SetBarItemIcon(bbiBarClearUrls, "trash", SvgIconProvider.HexError)
        SetBarItemIcon(bbiTabRestoreExcludedSites, "reset", SvgIconProvider.HexStandard)

        SetBarItemIcon(bbiBarExpandHeadings, "expand", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiBarCollapseHeadings, "collapse", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiTabResetExcludedWords, "reset", SvgIconProvider.HexStandard)

        SetBarItemIcon(bbiCtxCompShowDetail, "detail", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiCtxCompOpenUrl, "external", SvgIconProvider.HexAccentBlue)
        SetBarItemIcon(bbiCtxCompCopyUrl, "link", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiCtxCompCopyTitle, "copy", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiCtxCompCopySiteHeadingsMd, "markdown", SvgIconProvider.HexAccentBlue)
        SetBarItemIcon(bbiCtxCompExcludeSite, "exclude", SvgIconProvider.HexWarning)
        SetBarItemIcon(bbiCtxCompRestoreExcludedSites, "reset", SvgIconProvider.HexStandard)

        SetBarItemIcon(bbiCtxTreeCopyText, "copy", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiCtxTreeCopyNodeMd, "markdown", SvgIconProvider.HexAccentBlue)
        SetBarItemIcon(bbiCtxTreeOpenUrl, "external", SvgIconProvider.HexAccentBlue)
        SetBarItemIcon(bbiCtxTreeCopyUrl, "link", SvgIconProvider.HexStandard)

        SetBarItemIcon(bbiCtxWordCopyWord, "copy", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiCtxWordCopyTop20, "words", SvgIconProvider.HexAccentBlue)
        SetBarItemIcon(bbiCtxWordSearchInTree, "search", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiCtxWordExclude, "exclude", SvgIconProvider.HexWarning)
        SetBarItemIcon(bbiCtxWordResetExclusions, "reset", SvgIconProvider.HexStandard)

        SetBarItemIcon(bbiCtxOutlineCopySel, "copy", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiCtxOutlineSelectAll, "select_all", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiCtxManualCopySel, "copy", SvgIconProvider.HexStandard)
        SetBarItemIcon(bbiCtxManualSelectAll, "select_all", SvgIconProvider.HexStandard)
        ' The search button is the only icon set with text alignment, and it uses a 15 px size
        ' instead of the 16 px used for bar items.
        SetButtonIcon(btnGoogleSearch, "search", SvgIconProvider.HexStandard, 15)
    End Sub

    Private Shared Sub SetBarItemIcon(item As DevExpress.XtraBars.BarItem, iconKey As String, colorHex As String)
        ' Every bar item gets a fixed 16×16 size. Default colorization lets the skin adjust the
        ' colored SVG.
        item.ImageOptions.SvgImage = SvgIconProvider.GetIcon(iconKey, colorHex)
        item.ImageOptions.SvgImageSize = New Size(16, 16)
        item.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Default
    End Sub

    Private Shared Sub SetButtonIcon(btn As SimpleButton, iconKey As String, colorHex As String, sizePx As Integer)
        btn.ImageOptions.SvgImage = SvgIconProvider.GetIcon(iconKey, colorHex)
        btn.ImageOptions.SvgImageSize = New Size(sizePx, sizePx)
        btn.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Default
        ' The icon sits left of the caption, 5 px from the text.
        btn.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        btn.ImageOptions.ImageToTextIndent = 5
    End Sub

    Private Sub ConfigureContextMenus()
        ' Attaches the popup menus through barManager so right-clicking these two text editors
        ' shows the app's menus.
        barManager.SetPopupContextMenu(txtOutlineDraft, popupOutline)
        barManager.SetPopupContextMenu(txtManualUrls, popupManualUrls)
    End Sub

    ' ==================== ツールチップ設定処理 ====================

    Private Sub ConfigureAllTooltips()
        SetButtonTooltip(btnGoogleSearch, "Google検索を実行", "入力したキーワードで左側の内蔵ブラウザにGoogle検索結果を表示します（Enterキーでも実行できます）。")
        ' The summary label shares the form's tooltip controller, so it uses the tooltip fonts set
        ' in ApplyDpiSafeSizing.
        lblSummaryBar.ToolTipController = tooltipController
        lblSummaryBar.ToolTipTitle = "解析結果サマリー"
        lblSummaryBar.ToolTip = "解析を実行すると、成功件数・本文文字数の平均値・中央値・範囲と平均H2数・平均画像数などの詳細が表示されます。"
    End Sub

    Private Sub SetButtonTooltip(btn As SimpleButton, title As String, description As String)
        ' All button tooltips go through the same controller, so they share its appearance and
        ' fonts.
        btn.ToolTipController = tooltipController
        btn.ToolTipTitle = title
        btn.ToolTip = description
    End Sub

    ' ==================== セルフォント初期化・解放処理 ====================

    Private Sub InitializeCellFonts()
        ' The form owns these fonts for its whole lifetime. DisposeCellFonts releases them from
        ' OnFormClosing.
        _gridBoldFont = New Font("Yu Gothic UI", 9.0F, FontStyle.Bold)
        _treeSiteFont = New Font("Yu Gothic UI", 9.5F, FontStyle.Bold)
        _treeHeadingBoldFont = New Font("Yu Gothic UI", 9.0F, FontStyle.Bold)
        _tooltipFont = New Font("Yu Gothic UI", 9.0F, FontStyle.Regular)
        _tooltipTitleFont = New Font("Yu Gothic UI", 9.0F, FontStyle.Bold)
    End Sub

    Private Sub DisposeCellFonts()
        ' The Nothing checks let this run safely even if initialization did not finish.
        If _gridBoldFont IsNot Nothing Then _gridBoldFont.Dispose()
        If _treeSiteFont IsNot Nothing Then _treeSiteFont.Dispose()
        If _treeHeadingBoldFont IsNot Nothing Then _treeHeadingBoldFont.Dispose()
        If _tooltipFont IsNot Nothing Then _tooltipFont.Dispose()
        If _tooltipTitleFont IsNot Nothing Then _tooltipTitleFont.Dispose()
    End Sub

    ' ==================== 解析結果結合比較グリッドの設定 ====================

    Private Sub ConfigureComparisonGrid()
        ' Changes are batched between BeginUpdate and EndUpdate. Finally makes sure EndUpdate runs
        ' even if adding a column throws.
        viewComparison.BeginUpdate()
        Try
            ' Columns are cleared first so calling this again does not duplicate them.
            viewComparison.Columns.Clear()
            viewComparison.RowHeight = -1
            viewComparison.OptionsBehavior.Editable = False
            viewComparison.OptionsBehavior.ReadOnly = True
            viewComparison.OptionsView.ShowGroupPanel = False
            viewComparison.OptionsView.ColumnAutoWidth = False
            viewComparison.OptionsView.EnableAppearanceEvenRow = True
            ' With automatic row height turned off, RowHeight -1 leaves the row height at the
            ' view's default.
            viewComparison.OptionsView.RowAutoHeight = False
            viewComparison.OptionsFind.AlwaysVisible = True
            viewComparison.OptionsFind.FindNullPrompt = "タイトル・ドメイン・URLで絞り込み..."
            viewComparison.Appearance.HeaderPanel.Font = New Font("Yu Gothic UI", 9.0F, FontStyle.Bold)
            viewComparison.Appearance.HeaderPanel.Options.UseFont = True

            ' These widths are for 96 DPI; ApplyDpiGridColumnWidths later in the constructor
            ' rescales them. "n0" shows whole numbers with group separators, and Nothing leaves
            ' text columns unformatted.
            AddGridColumn(viewComparison, "Rank", "順位", 48, DevExpress.Utils.HorzAlignment.Center, "n0")
            AddGridColumn(viewComparison, "StatusText", "状態", 82, DevExpress.Utils.HorzAlignment.Center, Nothing)
            AddGridColumn(viewComparison, "DisplayTitle", "タイトル", 230, DevExpress.Utils.HorzAlignment.Near, Nothing)
            AddGridColumn(viewComparison, "TitleCharCount", "タイトル文字数", 92, DevExpress.Utils.HorzAlignment.Far, "n0")
            AddGridColumn(viewComparison, "BodyCharCount", "本文文字数", 88, DevExpress.Utils.HorzAlignment.Far, "n0")
            AddGridColumn(viewComparison, "ImageCount", "画像数", 62, DevExpress.Utils.HorzAlignment.Far, "n0")
            AddGridColumn(viewComparison, "H1Count", "H1", 42, DevExpress.Utils.HorzAlignment.Far, "n0")
            AddGridColumn(viewComparison, "H2Count", "H2", 42, DevExpress.Utils.HorzAlignment.Far, "n0")
            AddGridColumn(viewComparison, "H3Count", "H3", 42, DevExpress.Utils.HorzAlignment.Far, "n0")
            AddGridColumn(viewComparison, "MetaDescription", "メタディスクリプション", 220, DevExpress.Utils.HorzAlignment.Near, Nothing)
            AddGridColumn(viewComparison, "DescriptionCharCount", "説明文字数", 82, DevExpress.Utils.HorzAlignment.Far, "n0")
            AddGridColumn(viewComparison, "Domain", "ドメイン", 140, DevExpress.Utils.HorzAlignment.Near, Nothing)
            AddGridColumn(viewComparison, "Url", "URL", 210, DevExpress.Utils.HorzAlignment.Near, Nothing)
            AddGridColumn(viewComparison, "ErrorMessage", "エラー詳細", 210, DevExpress.Utils.HorzAlignment.Near, Nothing)
        Finally
            viewComparison.EndUpdate()
        End Try
    End Sub


End Class
