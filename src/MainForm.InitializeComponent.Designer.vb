Partial Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New ComponentModel.Container()
        Me.tooltipController = New DevExpress.Utils.ToolTipController(Me.components)
        Me.barManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barMainMenu = New DevExpress.XtraBars.Bar()
        Me.barToolbar = New DevExpress.XtraBars.Bar()
        Me.barStatus = New DevExpress.XtraBars.Bar()
        Me.barBrowserNav = New DevExpress.XtraBars.Bar()
        Me.barManualUrls = New DevExpress.XtraBars.Bar()
        Me.barComparisonTab = New DevExpress.XtraBars.Bar()
        Me.barHeadingsTab = New DevExpress.XtraBars.Bar()
        Me.barWordsTab = New DevExpress.XtraBars.Bar()
        Me.barOutlineTab = New DevExpress.XtraBars.Bar()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.dockBrowserBar = New DevExpress.XtraBars.StandaloneBarDockControl()
        Me.dockManualBar = New DevExpress.XtraBars.StandaloneBarDockControl()
        Me.dockComparisonBar = New DevExpress.XtraBars.StandaloneBarDockControl()
        Me.dockHeadingsBar = New DevExpress.XtraBars.StandaloneBarDockControl()
        Me.dockWordsBar = New DevExpress.XtraBars.StandaloneBarDockControl()
        Me.dockOutlineBar = New DevExpress.XtraBars.StandaloneBarDockControl()
        Me.bsiFile = New DevExpress.XtraBars.BarSubItem()
        Me.bsiAnalyze = New DevExpress.XtraBars.BarSubItem()
        Me.bsiEdit = New DevExpress.XtraBars.BarSubItem()
        Me.bsiView = New DevExpress.XtraBars.BarSubItem()
        Me.bsiHelp = New DevExpress.XtraBars.BarSubItem()
        Me.bbiExportComparisonCsv = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiExportHeadingsCsv = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiExportWordsCsv = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSaveOutline = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiExit = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiGoogleSearch = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiAnalyzeSerp = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiPreviewExtractedUrls = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiAnalyzeManualUrls = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiRunActiveAnalysis = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCancelAnalysis = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSettings = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyComparisonTsv = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyHeadingsMd = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyWordsTsv = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyOutline = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiPasteUrls = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCleanUrls = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiClearUrls = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSaveCurrentTab = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyCurrentTab = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiShowTabComparison = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiShowTabHeadings = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiShowTabWordFreq = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiShowTabOutline = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiExpandAllHeadings = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCollapseAllHeadings = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiRegenerateOutline = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenManual = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCheckLatestVersion = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenOfficialSite = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiAbout = New DevExpress.XtraBars.BarButtonItem()
        Me.bsiStatusText = New DevExpress.XtraBars.BarStaticItem()
        Me.beiStatusProgress = New DevExpress.XtraBars.BarEditItem()
        Me.riStatusProgress = New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar()
        Me.bsiSummaryBadge = New DevExpress.XtraBars.BarStaticItem()
        Me.bbiCreditLink = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiBrowserBack = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiBrowserForward = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiBrowserReload = New DevExpress.XtraBars.BarButtonItem()
        Me.beiBrowserUrl = New DevExpress.XtraBars.BarEditItem()
        Me.riBrowserUrl = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.bbiBarPreviewUrls = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiBarPasteUrls = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiBarCleanUrls = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiBarClearUrls = New DevExpress.XtraBars.BarButtonItem()
        Me.bsiComparisonHint = New DevExpress.XtraBars.BarStaticItem()
        Me.bbiTabRestoreExcludedSites = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiBarExpandHeadings = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiBarCollapseHeadings = New DevExpress.XtraBars.BarButtonItem()
        Me.bsiHeadingsHint = New DevExpress.XtraBars.BarStaticItem()
        Me.beiExcludeSearchQuery = New DevExpress.XtraBars.BarEditItem()
        Me.riExcludeSearchQuery = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.bbiTabResetExcludedWords = New DevExpress.XtraBars.BarButtonItem()
        Me.bsiWordsHint = New DevExpress.XtraBars.BarStaticItem()
        Me.beiOutlineFormat = New DevExpress.XtraBars.BarEditItem()
        Me.riOutlineFormat = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.bsiOutlineHint = New DevExpress.XtraBars.BarStaticItem()
        Me.popupComparison = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.bbiCtxCompShowDetail = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCtxCompOpenUrl = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCtxCompCopyUrl = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCtxCompCopyTitle = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCtxCompCopySiteHeadingsMd = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCtxCompExcludeSite = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCtxCompRestoreExcludedSites = New DevExpress.XtraBars.BarButtonItem()
        Me.popupHeadings = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.bbiCtxTreeCopyText = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCtxTreeCopyNodeMd = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCtxTreeOpenUrl = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCtxTreeCopyUrl = New DevExpress.XtraBars.BarButtonItem()
        Me.popupWordFreq = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.bbiCtxWordCopyWord = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCtxWordCopyTop20 = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCtxWordSearchInTree = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCtxWordExclude = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCtxWordResetExclusions = New DevExpress.XtraBars.BarButtonItem()
        Me.popupOutline = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.bbiCtxOutlineCopySel = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCtxOutlineSelectAll = New DevExpress.XtraBars.BarButtonItem()
        Me.popupManualUrls = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.bbiCtxManualCopySel = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCtxManualSelectAll = New DevExpress.XtraBars.BarButtonItem()
        Me.splitMain = New DevExpress.XtraEditors.SplitContainerControl()
        Me.tabSource = New DevExpress.XtraTab.XtraTabControl()
        Me.pageGoogleSearch = New DevExpress.XtraTab.XtraTabPage()
        Me.pageManualUrls = New DevExpress.XtraTab.XtraTabPage()
        Me.tblSearchControls = New System.Windows.Forms.TableLayoutPanel()
        Me.tblSearchInputRow = New System.Windows.Forms.TableLayoutPanel()
        Me.txtKeyword = New DevExpress.XtraEditors.TextEdit()
        Me.btnGoogleSearch = New DevExpress.XtraEditors.SimpleButton()
        Me.lblSearchHint = New DevExpress.XtraEditors.LabelControl()
        Me.pnlWebViewHost = New DevExpress.XtraEditors.PanelControl()
        Me.tblManualGuide = New System.Windows.Forms.TableLayoutPanel()
        Me.lblManualGuide = New DevExpress.XtraEditors.LabelControl()
        Me.txtManualUrls = New DevExpress.XtraEditors.MemoEdit()
        Me.pnlSummaryWrapper = New System.Windows.Forms.Panel()
        Me.pnlSummaryBar = New DevExpress.XtraEditors.PanelControl()
        Me.lblSummaryBar = New DevExpress.XtraEditors.LabelControl()
        Me.tabResults = New DevExpress.XtraTab.XtraTabControl()
        Me.pageComparison = New DevExpress.XtraTab.XtraTabPage()
        Me.pageHeadings = New DevExpress.XtraTab.XtraTabPage()
        Me.pageWordFreq = New DevExpress.XtraTab.XtraTabPage()
        Me.pageOutline = New DevExpress.XtraTab.XtraTabPage()
        Me.gridComparison = New DevExpress.XtraGrid.GridControl()
        Me.viewComparison = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.treeHeadings = New DevExpress.XtraTreeList.TreeList()
        Me.gridWordFreq = New DevExpress.XtraGrid.GridControl()
        Me.viewWordFreq = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.txtOutlineDraft = New DevExpress.XtraEditors.MemoEdit()
        CType(Me.barManager, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.riStatusProgress, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.riBrowserUrl, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.riExcludeSearchQuery, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.riOutlineFormat, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupComparison, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupHeadings, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupWordFreq, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupOutline, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupManualUrls, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitMain, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabSource, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtKeyword.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlWebViewHost, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtManualUrls.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlSummaryBar, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabResults, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridComparison, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.viewComparison, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.treeHeadings, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridWordFreq, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.viewWordFreq, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOutlineDraft.Properties, ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.SuspendLayout()
        Me.tabSource.SuspendLayout()
        Me.pageGoogleSearch.SuspendLayout()
        Me.pageManualUrls.SuspendLayout()
        Me.tblSearchControls.SuspendLayout()
        Me.tblSearchInputRow.SuspendLayout()
        Me.tblManualGuide.SuspendLayout()
        Me.pnlSummaryWrapper.SuspendLayout()
        Me.pnlSummaryBar.SuspendLayout()
        Me.tabResults.SuspendLayout()
        Me.pageComparison.SuspendLayout()
        Me.pageHeadings.SuspendLayout()
        Me.pageWordFreq.SuspendLayout()
        Me.pageOutline.SuspendLayout()
        Me.SuspendLayout()
        '
        'tooltipController
        '
        Me.tooltipController.InitialDelay = 350
        Me.tooltipController.AutoPopDelay = 12000
        Me.tooltipController.ReshowDelay = 120
        Me.tooltipController.Rounded = True
        Me.tooltipController.ShowBeak = True
        Me.tooltipController.ToolTipType = DevExpress.Utils.ToolTipType.Standard
        '
        'barManager
        '
        ConfigureStandaloneDockControl(Me.dockBrowserBar, "dockBrowserBar")
        ConfigureStandaloneDockControl(Me.dockManualBar, "dockManualBar")
        ConfigureStandaloneDockControl(Me.dockComparisonBar, "dockComparisonBar")
        ConfigureStandaloneDockControl(Me.dockHeadingsBar, "dockHeadingsBar")
        ConfigureStandaloneDockControl(Me.dockWordsBar, "dockWordsBar")
        ConfigureStandaloneDockControl(Me.dockOutlineBar, "dockOutlineBar")
        Me.barManager.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.barMainMenu, Me.barToolbar, Me.barStatus, Me.barBrowserNav, Me.barManualUrls, Me.barComparisonTab, Me.barHeadingsTab, Me.barWordsTab, Me.barOutlineTab})
        Me.barManager.DockControls.Add(Me.barDockControlTop)
        Me.barManager.DockControls.Add(Me.barDockControlBottom)
        Me.barManager.DockControls.Add(Me.barDockControlLeft)
        Me.barManager.DockControls.Add(Me.barDockControlRight)
        Me.barManager.DockControls.Add(Me.dockBrowserBar)
        Me.barManager.DockControls.Add(Me.dockManualBar)
        Me.barManager.DockControls.Add(Me.dockComparisonBar)
        Me.barManager.DockControls.Add(Me.dockHeadingsBar)
        Me.barManager.DockControls.Add(Me.dockWordsBar)
        Me.barManager.DockControls.Add(Me.dockOutlineBar)
        Me.barManager.Form = Me
        Me.barManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.bsiFile, Me.bsiAnalyze, Me.bsiEdit, Me.bsiView, Me.bsiHelp, Me.bbiExportComparisonCsv, Me.bbiExportHeadingsCsv, Me.bbiExportWordsCsv, Me.bbiSaveOutline, Me.bbiExit, Me.bbiGoogleSearch, Me.bbiAnalyzeSerp, Me.bbiPreviewExtractedUrls, Me.bbiAnalyzeManualUrls, Me.bbiRunActiveAnalysis, Me.bbiCancelAnalysis, Me.bbiSettings, Me.bbiCopyComparisonTsv, Me.bbiCopyHeadingsMd, Me.bbiCopyWordsTsv, Me.bbiCopyOutline, Me.bbiPasteUrls, Me.bbiCleanUrls, Me.bbiClearUrls, Me.bbiSaveCurrentTab, Me.bbiCopyCurrentTab, Me.bbiShowTabComparison, Me.bbiShowTabHeadings, Me.bbiShowTabWordFreq, Me.bbiShowTabOutline, Me.bbiExpandAllHeadings, Me.bbiCollapseAllHeadings, Me.bbiRegenerateOutline, Me.bbiOpenManual, Me.bbiCheckLatestVersion, Me.bbiOpenOfficialSite, Me.bbiAbout, Me.bsiStatusText, Me.beiStatusProgress, Me.bsiSummaryBadge, Me.bbiCreditLink, Me.bbiBrowserBack, Me.bbiBrowserForward, Me.bbiBrowserReload, Me.beiBrowserUrl, Me.bbiBarPreviewUrls, Me.bbiBarPasteUrls, Me.bbiBarCleanUrls, Me.bbiBarClearUrls, Me.bsiComparisonHint, Me.bbiTabRestoreExcludedSites, Me.bbiBarExpandHeadings, Me.bbiBarCollapseHeadings, Me.bsiHeadingsHint, Me.beiExcludeSearchQuery, Me.bbiTabResetExcludedWords, Me.bsiWordsHint, Me.beiOutlineFormat, Me.bsiOutlineHint, Me.bbiCtxCompShowDetail, Me.bbiCtxCompOpenUrl, Me.bbiCtxCompCopyUrl, Me.bbiCtxCompCopyTitle, Me.bbiCtxCompCopySiteHeadingsMd, Me.bbiCtxCompExcludeSite, Me.bbiCtxCompRestoreExcludedSites, Me.bbiCtxTreeCopyText, Me.bbiCtxTreeCopyNodeMd, Me.bbiCtxTreeOpenUrl, Me.bbiCtxTreeCopyUrl, Me.bbiCtxWordCopyWord, Me.bbiCtxWordCopyTop20, Me.bbiCtxWordSearchInTree, Me.bbiCtxWordExclude, Me.bbiCtxWordResetExclusions, Me.bbiCtxOutlineCopySel, Me.bbiCtxOutlineSelectAll, Me.bbiCtxManualCopySel, Me.bbiCtxManualSelectAll})
        Me.barManager.MainMenu = Me.barMainMenu
        Me.barManager.MaxItemId = 135
        Me.barManager.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.riStatusProgress, Me.riBrowserUrl, Me.riExcludeSearchQuery, Me.riOutlineFormat})
        Me.barManager.StatusBar = Me.barStatus
        Me.barManager.ToolTipController = Me.tooltipController
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.barManager
        Me.barDockControlTop.Size = New System.Drawing.Size(1020, 54)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 734)
        Me.barDockControlBottom.Manager = Me.barManager
        Me.barDockControlBottom.Size = New System.Drawing.Size(1020, 26)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 54)
        Me.barDockControlLeft.Manager = Me.barManager
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 680)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(1020, 54)
        Me.barDockControlRight.Manager = Me.barManager
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 680)
        '
        'barMainMenu
        '
        Me.barMainMenu.BarName = "MainMenu"
        Me.barMainMenu.DockCol = 0
        Me.barMainMenu.DockRow = 0
        Me.barMainMenu.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.barMainMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bsiFile), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiAnalyze), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiEdit), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiView), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiHelp)})
        Me.barMainMenu.OptionsBar.AllowQuickCustomization = False
        Me.barMainMenu.OptionsBar.DrawDragBorder = False
        Me.barMainMenu.OptionsBar.MultiLine = True
        Me.barMainMenu.OptionsBar.UseWholeRow = True
        Me.barMainMenu.Text = "メインメニュー"
        '
        'barToolbar
        '
        Me.barToolbar.BarName = "MainToolbar"
        Me.barToolbar.DockCol = 0
        Me.barToolbar.DockRow = 1
        Me.barToolbar.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.barToolbar.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiRunActiveAnalysis), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCancelAnalysis), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSaveCurrentTab, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyCurrentTab), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiRegenerateOutline), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSettings), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenManual), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCheckLatestVersion)})
        Me.barToolbar.OptionsBar.AllowQuickCustomization = False
        Me.barToolbar.OptionsBar.DrawDragBorder = False
        Me.barToolbar.OptionsBar.UseWholeRow = True
        Me.barToolbar.Text = "ツールバー"
        '
        'barStatus
        '
        Me.barStatus.BarName = "StatusBar"
        Me.barStatus.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Bottom
        Me.barStatus.DockCol = 0
        Me.barStatus.DockRow = 0
        Me.barStatus.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.barStatus.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bsiStatusText), New DevExpress.XtraBars.LinkPersistInfo(Me.beiStatusProgress), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiSummaryBadge, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCreditLink, True)})
        Me.barStatus.OptionsBar.AllowQuickCustomization = False
        Me.barStatus.OptionsBar.DrawDragBorder = False
        Me.barStatus.OptionsBar.UseWholeRow = True
        Me.barStatus.Text = "ステータスバー"
        '
        'barBrowserNav
        '
        ConfigureStandaloneBar(Me.barBrowserNav, "BrowserNavBar", "ブラウザ操作", Me.dockBrowserBar)
        Me.barBrowserNav.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiBrowserBack), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiBrowserForward), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiBrowserReload), New DevExpress.XtraBars.LinkPersistInfo(Me.beiBrowserUrl), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiBarPreviewUrls)})
        '
        'barManualUrls
        '
        ConfigureStandaloneBar(Me.barManualUrls, "ManualUrlsBar", "URLリスト操作", Me.dockManualBar)
        Me.barManualUrls.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiBarPasteUrls), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiBarCleanUrls), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiBarClearUrls, True)})
        '
        'barComparisonTab
        '
        ConfigureStandaloneBar(Me.barComparisonTab, "ComparisonTabBar", "一覧比較操作", Me.dockComparisonBar)
        Me.barComparisonTab.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bsiComparisonHint), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiTabRestoreExcludedSites)})
        '
        'barHeadingsTab
        '
        ConfigureStandaloneBar(Me.barHeadingsTab, "HeadingsTabBar", "見出しツリー操作", Me.dockHeadingsBar)
        Me.barHeadingsTab.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiBarExpandHeadings), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiBarCollapseHeadings), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiHeadingsHint, True)})
        '
        'barWordsTab
        '
        ConfigureStandaloneBar(Me.barWordsTab, "WordsTabBar", "頻出語操作", Me.dockWordsBar)
        Me.barWordsTab.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.beiExcludeSearchQuery), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiTabResetExcludedWords), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiWordsHint, True)})
        '
        'barOutlineTab
        '
        ConfigureStandaloneBar(Me.barOutlineTab, "OutlineTabBar", "構成案操作", Me.dockOutlineBar)
        Me.barOutlineTab.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.beiOutlineFormat), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiOutlineHint, True)})
        '
        'bsiFile
        '
        Me.bsiFile.Caption = "ファイル(&F)"
        Me.bsiFile.Id = 0
        Me.bsiFile.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExportComparisonCsv), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExportHeadingsCsv), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExportWordsCsv), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSaveOutline), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExit, True)})
        Me.bsiFile.Name = "bsiFile"
        '
        'bsiAnalyze
        '
        Me.bsiAnalyze.Caption = "解析(&A)"
        Me.bsiAnalyze.Id = 1
        Me.bsiAnalyze.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiGoogleSearch), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiAnalyzeSerp), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPreviewExtractedUrls), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiAnalyzeManualUrls, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCancelAnalysis, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSettings, True)})
        Me.bsiAnalyze.Name = "bsiAnalyze"
        '
        'bsiEdit
        '
        Me.bsiEdit.Caption = "編集(&E)"
        Me.bsiEdit.Id = 2
        Me.bsiEdit.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyComparisonTsv), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyHeadingsMd), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyWordsTsv), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyOutline), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPasteUrls, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCleanUrls), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiClearUrls)})
        Me.bsiEdit.Name = "bsiEdit"
        '
        'bsiView
        '
        Me.bsiView.Caption = "表示(&V)"
        Me.bsiView.Id = 3
        Me.bsiView.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowTabComparison), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowTabHeadings), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowTabWordFreq), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowTabOutline), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExpandAllHeadings, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCollapseAllHeadings), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiRegenerateOutline, True)})
        Me.bsiView.Name = "bsiView"
        '
        'bsiHelp
        '
        Me.bsiHelp.Caption = "ヘルプ(&H)"
        Me.bsiHelp.Id = 4
        Me.bsiHelp.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenManual), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCheckLatestVersion), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenOfficialSite), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiAbout, True)})
        Me.bsiHelp.Name = "bsiHelp"
        '
        'bbiExportComparisonCsv
        '
        Me.bbiExportComparisonCsv.Caption = "一覧比較をCSV保存..."
        Me.bbiExportComparisonCsv.Enabled = False
        Me.bbiExportComparisonCsv.Hint = "一覧比較テーブルをExcelでそのまま開けるCSVファイルとして保存します。"
        Me.bbiExportComparisonCsv.Id = 10
        Me.bbiExportComparisonCsv.Name = "bbiExportComparisonCsv"
        '
        'bbiExportHeadingsCsv
        '
        Me.bbiExportHeadingsCsv.Caption = "見出し一覧をCSV保存..."
        Me.bbiExportHeadingsCsv.Enabled = False
        Me.bbiExportHeadingsCsv.Hint = "全サイトのH1〜H3見出し一覧をCSVファイルとして保存します。"
        Me.bbiExportHeadingsCsv.Id = 11
        Me.bbiExportHeadingsCsv.Name = "bbiExportHeadingsCsv"
        '
        'bbiExportWordsCsv
        '
        Me.bbiExportWordsCsv.Caption = "頻出語ランキングをCSV保存..."
        Me.bbiExportWordsCsv.Enabled = False
        Me.bbiExportWordsCsv.Hint = "頻出語（共起語候補）TOP50ランキングをCSVファイルとして保存します。"
        Me.bbiExportWordsCsv.Id = 12
        Me.bbiExportWordsCsv.Name = "bbiExportWordsCsv"
        '
        'bbiSaveOutline
        '
        Me.bbiSaveOutline.Caption = "記事構成案をファイル保存..."
        Me.bbiSaveOutline.Enabled = False
        Me.bbiSaveOutline.Hint = "記事構成案たたき台をMarkdownまたはテキストファイルとして保存します。"
        Me.bbiSaveOutline.Id = 13
        Me.bbiSaveOutline.Name = "bbiSaveOutline"
        '
        'bbiExit
        '
        Me.bbiExit.Caption = "終了(&X)"
        Me.bbiExit.Hint = "アプリケーションを終了します。"
        Me.bbiExit.Id = 14
        Me.bbiExit.Name = "bbiExit"
        '
        'bbiGoogleSearch
        '
        Me.bbiGoogleSearch.Caption = "Google検索を実行"
        Me.bbiGoogleSearch.Enabled = False
        Me.bbiGoogleSearch.Hint = "入力中のキーワードで内蔵ブラウザにGoogle検索結果を表示します。"
        Me.bbiGoogleSearch.Id = 20
        Me.bbiGoogleSearch.Name = "bbiGoogleSearch"
        '
        'bbiAnalyzeSerp
        '
        Me.bbiAnalyzeSerp.Caption = "表示中の上位サイトを一括解析"
        Me.bbiAnalyzeSerp.Enabled = False
        Me.bbiAnalyzeSerp.Hint = "内蔵ブラウザのGoogle検索結果から自然検索URLを抽出して一括解析します。"
        Me.bbiAnalyzeSerp.Id = 21
        Me.bbiAnalyzeSerp.Name = "bbiAnalyzeSerp"
        '
        'bbiPreviewExtractedUrls
        '
        Me.bbiPreviewExtractedUrls.Caption = "抽出URLを事前確認"
        Me.bbiPreviewExtractedUrls.Enabled = False
        Me.bbiPreviewExtractedUrls.Hint = "内蔵ブラウザから抽出される自然検索URLの一覧と件数を事前確認します。"
        Me.bbiPreviewExtractedUrls.Id = 22
        Me.bbiPreviewExtractedUrls.Name = "bbiPreviewExtractedUrls"
        '
        'bbiAnalyzeManualUrls
        '
        Me.bbiAnalyzeManualUrls.Caption = "貼り付けたURLリストを一括解析"
        Me.bbiAnalyzeManualUrls.Enabled = False
        Me.bbiAnalyzeManualUrls.Hint = "「URL一括貼り付け」タブのURL群を一括解析します。"
        Me.bbiAnalyzeManualUrls.Id = 23
        Me.bbiAnalyzeManualUrls.Name = "bbiAnalyzeManualUrls"
        '
        'bbiRunActiveAnalysis
        '
        Me.bbiRunActiveAnalysis.Caption = "一括解析を実行"
        Me.bbiRunActiveAnalysis.Enabled = False
        Me.bbiRunActiveAnalysis.Hint = "現在選択中の左パネル（Google検索 または URL一括貼り付け）の対象サイトを一括解析します。"
        Me.bbiRunActiveAnalysis.Id = 24
        Me.bbiRunActiveAnalysis.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.bbiRunActiveAnalysis.ItemAppearance.Normal.Options.UseFont = True
        Me.bbiRunActiveAnalysis.Name = "bbiRunActiveAnalysis"
        Me.bbiRunActiveAnalysis.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiCancelAnalysis
        '
        Me.bbiCancelAnalysis.Caption = "キャンセル"
        Me.bbiCancelAnalysis.Enabled = False
        Me.bbiCancelAnalysis.Hint = "実行中の一括解析処理を安全に中断します。"
        Me.bbiCancelAnalysis.Id = 25
        Me.bbiCancelAnalysis.Name = "bbiCancelAnalysis"
        Me.bbiCancelAnalysis.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiSettings
        '
        Me.bbiSettings.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiSettings.Caption = "詳細設定"
        Me.bbiSettings.Hint = "解析件数・通信の待ち時間・除外ドメインや除外共起語を設定します。"
        Me.bbiSettings.Id = 26
        Me.bbiSettings.Name = "bbiSettings"
        Me.bbiSettings.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiCopyComparisonTsv
        '
        Me.bbiCopyComparisonTsv.Caption = "一覧比較を表形式でコピー"
        Me.bbiCopyComparisonTsv.Enabled = False
        Me.bbiCopyComparisonTsv.Hint = "一覧比較テーブルをExcelやスプレッドシートへ貼り付けられる形式でコピーします。"
        Me.bbiCopyComparisonTsv.Id = 30
        Me.bbiCopyComparisonTsv.Name = "bbiCopyComparisonTsv"
        '
        'bbiCopyHeadingsMd
        '
        Me.bbiCopyHeadingsMd.Caption = "見出し構成をMarkdownコピー"
        Me.bbiCopyHeadingsMd.Enabled = False
        Me.bbiCopyHeadingsMd.Hint = "全サイトのH1〜H3見出し階層をMarkdown形式でクリップボードへコピーします。"
        Me.bbiCopyHeadingsMd.Id = 31
        Me.bbiCopyHeadingsMd.Name = "bbiCopyHeadingsMd"
        '
        'bbiCopyWordsTsv
        '
        Me.bbiCopyWordsTsv.Caption = "頻出語ランキングを表形式でコピー"
        Me.bbiCopyWordsTsv.Enabled = False
        Me.bbiCopyWordsTsv.Hint = "頻出語TOP50ランキングをExcel貼付用の形式でクリップボードへコピーします。"
        Me.bbiCopyWordsTsv.Id = 32
        Me.bbiCopyWordsTsv.Name = "bbiCopyWordsTsv"
        '
        'bbiCopyOutline
        '
        Me.bbiCopyOutline.Caption = "記事構成案をコピー"
        Me.bbiCopyOutline.Enabled = False
        Me.bbiCopyOutline.Hint = "表示中の記事構成案たたき台の全文をクリップボードへコピーします。"
        Me.bbiCopyOutline.Id = 33
        Me.bbiCopyOutline.Name = "bbiCopyOutline"
        '
        'bbiPasteUrls
        '
        Me.bbiPasteUrls.Caption = "URLリストへクリップボード貼付"
        Me.bbiPasteUrls.Hint = "クリップボードのURL一覧を「URL一括貼り付け」欄へ追加します。"
        Me.bbiPasteUrls.Id = 34
        Me.bbiPasteUrls.Name = "bbiPasteUrls"
        '
        'bbiCleanUrls
        '
        Me.bbiCleanUrls.Caption = "重複・不正URLを整理"
        Me.bbiCleanUrls.Enabled = False
        Me.bbiCleanUrls.Hint = "URL一括貼り付け欄から重複や無効な行を取り除きます。"
        Me.bbiCleanUrls.Id = 35
        Me.bbiCleanUrls.Name = "bbiCleanUrls"
        '
        'bbiClearUrls
        '
        Me.bbiClearUrls.Caption = "URLリストをクリア"
        Me.bbiClearUrls.Enabled = False
        Me.bbiClearUrls.Hint = "URL一括貼り付け欄の内容をすべて消去します。"
        Me.bbiClearUrls.Id = 36
        Me.bbiClearUrls.Name = "bbiClearUrls"
        '
        'bbiSaveCurrentTab
        '
        Me.bbiSaveCurrentTab.Caption = "一覧をCSV保存"
        Me.bbiSaveCurrentTab.Enabled = False
        Me.bbiSaveCurrentTab.Hint = "現在開いている結果タブの内容をファイル保存します。"
        Me.bbiSaveCurrentTab.Id = 37
        Me.bbiSaveCurrentTab.Name = "bbiSaveCurrentTab"
        Me.bbiSaveCurrentTab.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiCopyCurrentTab
        '
        Me.bbiCopyCurrentTab.Caption = "表コピー"
        Me.bbiCopyCurrentTab.Enabled = False
        Me.bbiCopyCurrentTab.Hint = "現在開いている結果タブの内容をクリップボードへコピーします。"
        Me.bbiCopyCurrentTab.Id = 38
        Me.bbiCopyCurrentTab.Name = "bbiCopyCurrentTab"
        Me.bbiCopyCurrentTab.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiShowTabComparison
        '
        Me.bbiShowTabComparison.Caption = "一覧比較"
        Me.bbiShowTabComparison.Id = 40
        Me.bbiShowTabComparison.Name = "bbiShowTabComparison"
        '
        'bbiShowTabHeadings
        '
        Me.bbiShowTabHeadings.Caption = "見出しツリー（H1〜H3）"
        Me.bbiShowTabHeadings.Id = 41
        Me.bbiShowTabHeadings.Name = "bbiShowTabHeadings"
        '
        'bbiShowTabWordFreq
        '
        Me.bbiShowTabWordFreq.Caption = "頻出語ランキング（TOP50）"
        Me.bbiShowTabWordFreq.Id = 42
        Me.bbiShowTabWordFreq.Name = "bbiShowTabWordFreq"
        '
        'bbiShowTabOutline
        '
        Me.bbiShowTabOutline.Caption = "構成案たたき台"
        Me.bbiShowTabOutline.Id = 43
        Me.bbiShowTabOutline.Name = "bbiShowTabOutline"
        '
        'bbiExpandAllHeadings
        '
        Me.bbiExpandAllHeadings.Caption = "すべて展開"
        Me.bbiExpandAllHeadings.Enabled = False
        Me.bbiExpandAllHeadings.Hint = "見出しツリーの全項目を展開します。"
        Me.bbiExpandAllHeadings.Id = 44
        Me.bbiExpandAllHeadings.Name = "bbiExpandAllHeadings"
        '
        'bbiCollapseAllHeadings
        '
        Me.bbiCollapseAllHeadings.Caption = "すべて折畳"
        Me.bbiCollapseAllHeadings.Enabled = False
        Me.bbiCollapseAllHeadings.Hint = "見出しツリーをサイト単位まで折りたたみます。"
        Me.bbiCollapseAllHeadings.Id = 45
        Me.bbiCollapseAllHeadings.Name = "bbiCollapseAllHeadings"
        '
        'bbiRegenerateOutline
        '
        Me.bbiRegenerateOutline.Caption = "構成案を再生成"
        Me.bbiRegenerateOutline.Enabled = False
        Me.bbiRegenerateOutline.Hint = "現在の解析結果と出力形式から記事構成案たたき台を再生成します。"
        Me.bbiRegenerateOutline.Id = 46
        Me.bbiRegenerateOutline.Name = "bbiRegenerateOutline"
        Me.bbiRegenerateOutline.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiOpenManual
        '
        Me.bbiOpenManual.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiOpenManual.Caption = "オンラインマニュアル"
        Me.bbiOpenManual.Hint = "オンラインマニュアルをブラウザで開きます。"
        Me.bbiOpenManual.Id = 100
        Me.bbiOpenManual.Name = "bbiOpenManual"
        Me.bbiOpenManual.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiCheckLatestVersion
        '
        Me.bbiCheckLatestVersion.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiCheckLatestVersion.Caption = "最新版を確認"
        Me.bbiCheckLatestVersion.Hint = "公式配布ページで最新版を確認します。"
        Me.bbiCheckLatestVersion.Id = 50
        Me.bbiCheckLatestVersion.Name = "bbiCheckLatestVersion"
        Me.bbiCheckLatestVersion.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiOpenOfficialSite
        '
        Me.bbiOpenOfficialSite.Caption = "WELDALIA公式サイトを開く"
        Me.bbiOpenOfficialSite.Hint = "WELDALIA公式サイトをブラウザで開きます。"
        Me.bbiOpenOfficialSite.Id = 51
        Me.bbiOpenOfficialSite.Name = "bbiOpenOfficialSite"
        '
        'bbiAbout
        '
        Me.bbiAbout.Caption = "バージョン情報"
        Me.bbiAbout.Hint = "このソフトの情報を表示します。"
        Me.bbiAbout.Id = 52
        Me.bbiAbout.Name = "bbiAbout"
        '
        'bsiStatusText
        '
        Me.bsiStatusText.AutoSize = DevExpress.XtraBars.BarStaticItemSize.Spring
        Me.bsiStatusText.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiStatusText.Caption = "準備完了：キーワードを入力して「Google検索」を押すか、「URL一括貼り付け」タブにURLを入力してください。"
        Me.bsiStatusText.Id = 53
        Me.bsiStatusText.Name = "bsiStatusText"
        '
        'riStatusProgress
        '
        Me.riStatusProgress.Minimum = 0
        Me.riStatusProgress.Maximum = 100
        Me.riStatusProgress.Name = "riStatusProgress"
        Me.riStatusProgress.PercentView = True
        Me.riStatusProgress.ShowTitle = True
        '
        'beiStatusProgress
        '
        Me.beiStatusProgress.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.beiStatusProgress.CanOpenEdit = False
        Me.beiStatusProgress.Edit = Me.riStatusProgress
        Me.beiStatusProgress.EditValue = 0
        Me.beiStatusProgress.EditWidth = 100
        Me.beiStatusProgress.Id = 56
        Me.beiStatusProgress.Name = "beiStatusProgress"
        Me.beiStatusProgress.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'bsiSummaryBadge
        '
        Me.bsiSummaryBadge.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bsiSummaryBadge.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiSummaryBadge.Caption = "解析結果：0件"
        Me.bsiSummaryBadge.Id = 54
        Me.bsiSummaryBadge.Name = "bsiSummaryBadge"
        '
        'bbiCreditLink
        '
        Me.bbiCreditLink.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiCreditLink.Caption = "提供：HP作成ソフト WELDALIA（https://www.hp-builder.example/）"
        Me.bbiCreditLink.Hint = "クリックしてWELDALIA公式サイトを開く"
        Me.bbiCreditLink.Id = 55
        Me.bbiCreditLink.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Underline)
        Me.bbiCreditLink.ItemAppearance.Normal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(175, Byte), Integer))
        Me.bbiCreditLink.ItemAppearance.Normal.Options.UseFont = True
        Me.bbiCreditLink.ItemAppearance.Normal.Options.UseForeColor = True
        Me.bbiCreditLink.ItemAppearance.Hovered.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Underline)
        Me.bbiCreditLink.ItemAppearance.Hovered.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.bbiCreditLink.ItemAppearance.Hovered.Options.UseFont = True
        Me.bbiCreditLink.ItemAppearance.Hovered.Options.UseForeColor = True
        Me.bbiCreditLink.ItemAppearance.Pressed.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Underline)
        Me.bbiCreditLink.ItemAppearance.Pressed.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.bbiCreditLink.ItemAppearance.Pressed.Options.UseFont = True
        Me.bbiCreditLink.ItemAppearance.Pressed.Options.UseForeColor = True
        Me.bbiCreditLink.Name = "bbiCreditLink"
        Me.bbiCreditLink.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.Caption
        '
        'bbiBrowserBack
        '
        Me.bbiBrowserBack.Caption = "戻る"
        Me.bbiBrowserBack.Enabled = False
        Me.bbiBrowserBack.Hint = "前のページへ戻ります。"
        Me.bbiBrowserBack.Id = 101
        Me.bbiBrowserBack.Name = "bbiBrowserBack"
        '
        'bbiBrowserForward
        '
        Me.bbiBrowserForward.Caption = "進む"
        Me.bbiBrowserForward.Enabled = False
        Me.bbiBrowserForward.Hint = "次のページへ進みます。"
        Me.bbiBrowserForward.Id = 102
        Me.bbiBrowserForward.Name = "bbiBrowserForward"
        '
        'bbiBrowserReload
        '
        Me.bbiBrowserReload.Caption = "更新"
        Me.bbiBrowserReload.Enabled = False
        Me.bbiBrowserReload.Hint = "表示中のページを再読み込みします。"
        Me.bbiBrowserReload.Id = 103
        Me.bbiBrowserReload.Name = "bbiBrowserReload"
        '
        'riBrowserUrl
        '
        Me.riBrowserUrl.Name = "riBrowserUrl"
        Me.riBrowserUrl.NullValuePrompt = "検索を実行するとURLが表示されます"
        Me.riBrowserUrl.NullValuePromptShowForEmptyValue = True
        Me.riBrowserUrl.ReadOnly = True
        '
        'beiBrowserUrl
        '
        Me.beiBrowserUrl.AutoFillWidth = True
        Me.beiBrowserUrl.Edit = Me.riBrowserUrl
        Me.beiBrowserUrl.EditValue = ""
        Me.beiBrowserUrl.EditWidth = 160
        Me.beiBrowserUrl.Hint = "内蔵ブラウザに表示中のページURLです。"
        Me.beiBrowserUrl.Id = 104
        Me.beiBrowserUrl.MinWidth = 60
        Me.beiBrowserUrl.Name = "beiBrowserUrl"
        '
        'bbiBarPreviewUrls
        '
        Me.bbiBarPreviewUrls.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiBarPreviewUrls.Caption = "URL抽出確認"
        Me.bbiBarPreviewUrls.Enabled = False
        Me.bbiBarPreviewUrls.Hint = "表示中の検索結果から解析対象として抽出されるURLを事前確認します。"
        Me.bbiBarPreviewUrls.Id = 105
        Me.bbiBarPreviewUrls.Name = "bbiBarPreviewUrls"
        Me.bbiBarPreviewUrls.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiBarPasteUrls
        '
        Me.bbiBarPasteUrls.Caption = "クリップボード貼付"
        Me.bbiBarPasteUrls.Hint = "クリップボードにコピーされたURL一覧を入力欄へ追加貼り付けします。"
        Me.bbiBarPasteUrls.Id = 106
        Me.bbiBarPasteUrls.Name = "bbiBarPasteUrls"
        Me.bbiBarPasteUrls.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiBarCleanUrls
        '
        Me.bbiBarCleanUrls.Caption = "重複・不正整理"
        Me.bbiBarCleanUrls.Enabled = False
        Me.bbiBarCleanUrls.Hint = "入力欄から空行・無効な行・重複URLを取り除き、有効なURLのみに整理します。"
        Me.bbiBarCleanUrls.Id = 107
        Me.bbiBarCleanUrls.Name = "bbiBarCleanUrls"
        Me.bbiBarCleanUrls.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiBarClearUrls
        '
        Me.bbiBarClearUrls.Caption = "クリア"
        Me.bbiBarClearUrls.Enabled = False
        Me.bbiBarClearUrls.Hint = "入力欄に貼り付けたURLをすべて消去します。"
        Me.bbiBarClearUrls.Id = 108
        Me.bbiBarClearUrls.Name = "bbiBarClearUrls"
        Me.bbiBarClearUrls.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bsiComparisonHint
        '
        Me.bsiComparisonHint.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiComparisonHint.Caption = "行をダブルクリックでサイト詳細 ／ 右クリックでブラウザ起動・コピー・サイト除外"
        Me.bsiComparisonHint.Id = 109
        Me.bsiComparisonHint.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!)
        Me.bsiComparisonHint.ItemAppearance.Normal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.bsiComparisonHint.ItemAppearance.Normal.Options.UseFont = True
        Me.bsiComparisonHint.ItemAppearance.Normal.Options.UseForeColor = True
        Me.bsiComparisonHint.Name = "bsiComparisonHint"
        '
        'bbiTabRestoreExcludedSites
        '
        Me.bbiTabRestoreExcludedSites.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiTabRestoreExcludedSites.Caption = "除外サイトを復元"
        Me.bbiTabRestoreExcludedSites.Enabled = False
        Me.bbiTabRestoreExcludedSites.Hint = "右クリックで除外したサイトを解析結果へ戻して再集計します。"
        Me.bbiTabRestoreExcludedSites.Id = 110
        Me.bbiTabRestoreExcludedSites.Name = "bbiTabRestoreExcludedSites"
        Me.bbiTabRestoreExcludedSites.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        Me.bbiTabRestoreExcludedSites.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'bbiBarExpandHeadings
        '
        Me.bbiBarExpandHeadings.Caption = "すべて展開"
        Me.bbiBarExpandHeadings.Enabled = False
        Me.bbiBarExpandHeadings.Hint = "見出しツリーのすべての項目を展開してH1〜H3を一括表示します。"
        Me.bbiBarExpandHeadings.Id = 111
        Me.bbiBarExpandHeadings.Name = "bbiBarExpandHeadings"
        Me.bbiBarExpandHeadings.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiBarCollapseHeadings
        '
        Me.bbiBarCollapseHeadings.Caption = "すべて折畳"
        Me.bbiBarCollapseHeadings.Enabled = False
        Me.bbiBarCollapseHeadings.Hint = "見出しツリーをサイト単位まで折りたたみます。"
        Me.bbiBarCollapseHeadings.Id = 112
        Me.bbiBarCollapseHeadings.Name = "bbiBarCollapseHeadings"
        Me.bbiBarCollapseHeadings.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bsiHeadingsHint
        '
        Me.bsiHeadingsHint.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiHeadingsHint.Caption = "右クリックで見出しコピーやURL表示ができます"
        Me.bsiHeadingsHint.Id = 113
        Me.bsiHeadingsHint.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!)
        Me.bsiHeadingsHint.ItemAppearance.Normal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.bsiHeadingsHint.ItemAppearance.Normal.Options.UseFont = True
        Me.bsiHeadingsHint.ItemAppearance.Normal.Options.UseForeColor = True
        Me.bsiHeadingsHint.Name = "bsiHeadingsHint"
        '
        'beiExcludeSearchQuery
        '
        Me.beiExcludeSearchQuery.Edit = Me.riExcludeSearchQuery
        Me.beiExcludeSearchQuery.EditValue = False
        Me.beiExcludeSearchQuery.EditWidth = 212
        Me.beiExcludeSearchQuery.Hint = "オンにすると検索キーワード自体をランキングから除外し、周辺の共起語を見つけやすくします。"
        Me.beiExcludeSearchQuery.Id = 114
        Me.beiExcludeSearchQuery.Name = "beiExcludeSearchQuery"
        '
        'riExcludeSearchQuery
        '
        Me.riExcludeSearchQuery.AutoWidth = True
        Me.riExcludeSearchQuery.Caption = "検索キーワード自体を除外する"
        Me.riExcludeSearchQuery.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.riExcludeSearchQuery.Name = "riExcludeSearchQuery"
        '
        'bbiTabResetExcludedWords
        '
        Me.bbiTabResetExcludedWords.Caption = "除外語をリセット"
        Me.bbiTabResetExcludedWords.Hint = "除外した共起語をすべて元に戻してランキングを再集計します。"
        Me.bbiTabResetExcludedWords.Id = 115
        Me.bbiTabResetExcludedWords.Name = "bbiTabResetExcludedWords"
        Me.bbiTabResetExcludedWords.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        Me.bbiTabResetExcludedWords.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'bsiWordsHint
        '
        Me.bsiWordsHint.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiWordsHint.Caption = "右クリックでコピー・見出し検索・除外"
        Me.bsiWordsHint.Id = 116
        Me.bsiWordsHint.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!)
        Me.bsiWordsHint.ItemAppearance.Normal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.bsiWordsHint.ItemAppearance.Normal.Options.UseFont = True
        Me.bsiWordsHint.ItemAppearance.Normal.Options.UseForeColor = True
        Me.bsiWordsHint.Name = "bsiWordsHint"
        '
        'riOutlineFormat
        '
        Me.riOutlineFormat.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.riOutlineFormat.Items.AddRange(New Object() {OutlineFormatMarkdownText, OutlineFormatPlainText})
        Me.riOutlineFormat.Name = "riOutlineFormat"
        Me.riOutlineFormat.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'beiOutlineFormat
        '
        Me.beiOutlineFormat.Caption = "出力形式："
        Me.beiOutlineFormat.Edit = Me.riOutlineFormat
        Me.beiOutlineFormat.EditValue = OutlineFormatMarkdownText
        Me.beiOutlineFormat.EditWidth = 168
        Me.beiOutlineFormat.Hint = "記事構成案たたき台をMarkdown形式またはテキスト形式に切り替えます。"
        Me.beiOutlineFormat.Id = 117
        Me.beiOutlineFormat.Name = "beiOutlineFormat"
        '
        'bsiOutlineHint
        '
        Me.bsiOutlineHint.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiOutlineHint.Caption = "上部の「構成案を再生成」で最新結果から作り直せます"
        Me.bsiOutlineHint.Id = 118
        Me.bsiOutlineHint.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!)
        Me.bsiOutlineHint.ItemAppearance.Normal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.bsiOutlineHint.ItemAppearance.Normal.Options.UseFont = True
        Me.bsiOutlineHint.ItemAppearance.Normal.Options.UseForeColor = True
        Me.bsiOutlineHint.Name = "bsiOutlineHint"
        '
        'bbiCtxCompShowDetail
        '
        Me.bbiCtxCompShowDetail.Caption = "サイト詳細を表示..."
        Me.bbiCtxCompShowDetail.Id = 59
        Me.bbiCtxCompShowDetail.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.bbiCtxCompShowDetail.ItemAppearance.Normal.Options.UseFont = True
        Me.bbiCtxCompShowDetail.Name = "bbiCtxCompShowDetail"
        '
        'bbiCtxCompOpenUrl
        '
        Me.bbiCtxCompOpenUrl.Caption = "URLをブラウザで開く"
        Me.bbiCtxCompOpenUrl.Id = 60
        Me.bbiCtxCompOpenUrl.Name = "bbiCtxCompOpenUrl"
        '
        'bbiCtxCompCopyUrl
        '
        Me.bbiCtxCompCopyUrl.Caption = "URLをコピー"
        Me.bbiCtxCompCopyUrl.Id = 61
        Me.bbiCtxCompCopyUrl.Name = "bbiCtxCompCopyUrl"
        '
        'bbiCtxCompCopyTitle
        '
        Me.bbiCtxCompCopyTitle.Caption = "タイトルをコピー"
        Me.bbiCtxCompCopyTitle.Id = 62
        Me.bbiCtxCompCopyTitle.Name = "bbiCtxCompCopyTitle"
        '
        'bbiCtxCompCopySiteHeadingsMd
        '
        Me.bbiCtxCompCopySiteHeadingsMd.Caption = "このサイトの見出しをMarkdownコピー"
        Me.bbiCtxCompCopySiteHeadingsMd.Id = 63
        Me.bbiCtxCompCopySiteHeadingsMd.Name = "bbiCtxCompCopySiteHeadingsMd"
        '
        'bbiCtxCompExcludeSite
        '
        Me.bbiCtxCompExcludeSite.Caption = "このサイトを解析結果から除外"
        Me.bbiCtxCompExcludeSite.Id = 64
        Me.bbiCtxCompExcludeSite.Name = "bbiCtxCompExcludeSite"
        '
        'bbiCtxCompRestoreExcludedSites
        '
        Me.bbiCtxCompRestoreExcludedSites.Caption = "除外したサイトをすべて復元"
        Me.bbiCtxCompRestoreExcludedSites.Enabled = False
        Me.bbiCtxCompRestoreExcludedSites.Id = 65
        Me.bbiCtxCompRestoreExcludedSites.Name = "bbiCtxCompRestoreExcludedSites"
        '
        'popupComparison
        '
        Me.popupComparison.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxCompShowDetail), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxCompOpenUrl, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxCompCopyUrl), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxCompCopyTitle), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxCompCopySiteHeadingsMd), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxCompExcludeSite, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxCompRestoreExcludedSites), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyComparisonTsv, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExportComparisonCsv)})
        Me.popupComparison.Manager = Me.barManager
        Me.popupComparison.Name = "popupComparison"
        '
        'bbiCtxTreeCopyText
        '
        Me.bbiCtxTreeCopyText.Caption = "見出しテキストをコピー"
        Me.bbiCtxTreeCopyText.Id = 70
        Me.bbiCtxTreeCopyText.Name = "bbiCtxTreeCopyText"
        '
        'bbiCtxTreeCopyNodeMd
        '
        Me.bbiCtxTreeCopyNodeMd.Caption = "選択項目配下をMarkdownコピー"
        Me.bbiCtxTreeCopyNodeMd.Id = 71
        Me.bbiCtxTreeCopyNodeMd.Name = "bbiCtxTreeCopyNodeMd"
        '
        'bbiCtxTreeOpenUrl
        '
        Me.bbiCtxTreeOpenUrl.Caption = "該当ページのURLをブラウザで開く"
        Me.bbiCtxTreeOpenUrl.Id = 72
        Me.bbiCtxTreeOpenUrl.Name = "bbiCtxTreeOpenUrl"
        '
        'bbiCtxTreeCopyUrl
        '
        Me.bbiCtxTreeCopyUrl.Caption = "該当ページのURLをコピー"
        Me.bbiCtxTreeCopyUrl.Id = 73
        Me.bbiCtxTreeCopyUrl.Name = "bbiCtxTreeCopyUrl"
        '
        'popupHeadings
        '
        Me.popupHeadings.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxTreeCopyText), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxTreeCopyNodeMd), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxTreeOpenUrl, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxTreeCopyUrl), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExpandAllHeadings, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCollapseAllHeadings), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyHeadingsMd, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExportHeadingsCsv)})
        Me.popupHeadings.Manager = Me.barManager
        Me.popupHeadings.Name = "popupHeadings"
        '
        'bbiCtxWordCopyWord
        '
        Me.bbiCtxWordCopyWord.Caption = "共起語をコピー"
        Me.bbiCtxWordCopyWord.Id = 80
        Me.bbiCtxWordCopyWord.Name = "bbiCtxWordCopyWord"
        '
        'bbiCtxWordCopyTop20
        '
        Me.bbiCtxWordCopyTop20.Caption = "上位20語をカンマ区切りでコピー"
        Me.bbiCtxWordCopyTop20.Id = 81
        Me.bbiCtxWordCopyTop20.Name = "bbiCtxWordCopyTop20"
        '
        'bbiCtxWordSearchInTree
        '
        Me.bbiCtxWordSearchInTree.Caption = "見出しツリーでこの語を検索"
        Me.bbiCtxWordSearchInTree.Id = 82
        Me.bbiCtxWordSearchInTree.Name = "bbiCtxWordSearchInTree"
        '
        'bbiCtxWordExclude
        '
        Me.bbiCtxWordExclude.Caption = "この語をランキングから除外"
        Me.bbiCtxWordExclude.Id = 83
        Me.bbiCtxWordExclude.Name = "bbiCtxWordExclude"
        '
        'bbiCtxWordResetExclusions
        '
        Me.bbiCtxWordResetExclusions.Caption = "除外語をすべてリセット"
        Me.bbiCtxWordResetExclusions.Enabled = False
        Me.bbiCtxWordResetExclusions.Id = 84
        Me.bbiCtxWordResetExclusions.Name = "bbiCtxWordResetExclusions"
        '
        'popupWordFreq
        '
        Me.popupWordFreq.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxWordCopyWord), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxWordCopyTop20), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxWordSearchInTree), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxWordExclude, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxWordResetExclusions), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyWordsTsv, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExportWordsCsv)})
        Me.popupWordFreq.Manager = Me.barManager
        Me.popupWordFreq.Name = "popupWordFreq"
        '
        'bbiCtxOutlineCopySel
        '
        Me.bbiCtxOutlineCopySel.Caption = "選択テキストをコピー"
        Me.bbiCtxOutlineCopySel.Id = 90
        Me.bbiCtxOutlineCopySel.Name = "bbiCtxOutlineCopySel"
        '
        'bbiCtxOutlineSelectAll
        '
        Me.bbiCtxOutlineSelectAll.Caption = "すべて選択"
        Me.bbiCtxOutlineSelectAll.Id = 91
        Me.bbiCtxOutlineSelectAll.Name = "bbiCtxOutlineSelectAll"
        '
        'popupOutline
        '
        Me.popupOutline.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxOutlineCopySel), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyOutline), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxOutlineSelectAll), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiRegenerateOutline, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSaveOutline)})
        Me.popupOutline.Manager = Me.barManager
        Me.popupOutline.Name = "popupOutline"
        '
        'bbiCtxManualCopySel
        '
        Me.bbiCtxManualCopySel.Caption = "選択URLをコピー"
        Me.bbiCtxManualCopySel.Id = 95
        Me.bbiCtxManualCopySel.Name = "bbiCtxManualCopySel"
        '
        'bbiCtxManualSelectAll
        '
        Me.bbiCtxManualSelectAll.Caption = "すべて選択"
        Me.bbiCtxManualSelectAll.Id = 96
        Me.bbiCtxManualSelectAll.Name = "bbiCtxManualSelectAll"
        '
        'popupManualUrls
        '
        Me.popupManualUrls.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPasteUrls), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxManualCopySel), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCtxManualSelectAll), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCleanUrls, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiClearUrls), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiAnalyzeManualUrls, True)})
        Me.popupManualUrls.Manager = Me.barManager
        Me.popupManualUrls.Name = "popupManualUrls"
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.Horizontal = True
        Me.splitMain.SplitterPosition = 428
        Me.splitMain.Panel1.MinSize = 300
        Me.splitMain.Panel2.MinSize = 440
        Me.splitMain.Panel1.Padding = New System.Windows.Forms.Padding(8, 6, 4, 6)
        Me.splitMain.Panel2.Padding = New System.Windows.Forms.Padding(4, 6, 8, 6)
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.tabSource)
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.tabResults)
        Me.splitMain.Panel2.Controls.Add(Me.pnlSummaryWrapper)
        '
        'tabSource
        '
        Me.tabSource.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabSource.SelectedTabPage = Me.pageGoogleSearch
        Me.tabSource.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.pageGoogleSearch, Me.pageManualUrls})
        '
        'pageGoogleSearch
        '
        Me.pageGoogleSearch.Text = "Google検索から取得"
        Me.pageGoogleSearch.Controls.Add(Me.pnlWebViewHost)
        Me.pageGoogleSearch.Controls.Add(Me.dockBrowserBar)
        Me.pageGoogleSearch.Controls.Add(Me.tblSearchControls)
        '
        'tblSearchControls
        '
        Me.tblSearchControls.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblSearchControls.AutoSize = True
        Me.tblSearchControls.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblSearchControls.BackColor = System.Drawing.Color.Transparent
        Me.tblSearchControls.Padding = New System.Windows.Forms.Padding(8, 6, 8, 5)
        Me.tblSearchControls.ColumnCount = 1
        Me.tblSearchControls.RowCount = 2
        Me.tblSearchControls.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblSearchControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblSearchControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblSearchControls.Controls.Add(Me.tblSearchInputRow, 0, 0)
        Me.tblSearchControls.Controls.Add(Me.lblSearchHint, 0, 1)
        '
        'tblSearchInputRow
        '
        Me.tblSearchInputRow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblSearchInputRow.AutoSize = True
        Me.tblSearchInputRow.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblSearchInputRow.BackColor = System.Drawing.Color.Transparent
        Me.tblSearchInputRow.Margin = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.tblSearchInputRow.ColumnCount = 2
        Me.tblSearchInputRow.RowCount = 1
        Me.tblSearchInputRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblSearchInputRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblSearchInputRow.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblSearchInputRow.Controls.Add(Me.txtKeyword, 0, 0)
        Me.tblSearchInputRow.Controls.Add(Me.btnGoogleSearch, 1, 0)
        '
        'txtKeyword
        '
        Me.txtKeyword.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtKeyword.Margin = New System.Windows.Forms.Padding(0, 0, 6, 0)
        Me.txtKeyword.Properties.NullValuePrompt = "キーワードを入力（例：ホームページ作成）"
        Me.txtKeyword.Properties.NullValuePromptShowForEmptyValue = True
        '
        'btnGoogleSearch
        '
        Me.btnGoogleSearch.Enabled = False
        Me.btnGoogleSearch.Text = "Google検索"
        Me.btnGoogleSearch.Size = New System.Drawing.Size(124, 28)
        Me.btnGoogleSearch.Margin = New System.Windows.Forms.Padding(0)
        Me.btnGoogleSearch.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnGoogleSearch.Appearance.Options.UseFont = True
        '
        'lblSearchHint
        '
        Me.lblSearchHint.Text = "キーワードを入力して［Google検索］を押すと検索結果が表示されます"
        Me.lblSearchHint.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSearchHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblSearchHint.Margin = New System.Windows.Forms.Padding(0)
        Me.lblSearchHint.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblSearchHint.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblSearchHint.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblSearchHint.Appearance.Options.UseFont = True
        Me.lblSearchHint.Appearance.Options.UseForeColor = True
        Me.lblSearchHint.Appearance.Options.UseTextOptions = True
        '
        'pnlWebViewHost
        '
        Me.pnlWebViewHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
        Me.pnlWebViewHost.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'pageManualUrls
        '
        Me.pageManualUrls.Text = "URL一括貼り付け"
        Me.pageManualUrls.Controls.Add(Me.txtManualUrls)
        Me.pageManualUrls.Controls.Add(Me.dockManualBar)
        Me.pageManualUrls.Controls.Add(Me.tblManualGuide)
        '
        'tblManualGuide
        '
        Me.tblManualGuide.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblManualGuide.AutoSize = True
        Me.tblManualGuide.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblManualGuide.BackColor = System.Drawing.Color.Transparent
        Me.tblManualGuide.Padding = New System.Windows.Forms.Padding(8, 6, 8, 6)
        Me.tblManualGuide.ColumnCount = 1
        Me.tblManualGuide.RowCount = 1
        Me.tblManualGuide.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblManualGuide.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblManualGuide.Controls.Add(Me.lblManualGuide, 0, 0)
        '
        'lblManualGuide
        '
        Me.lblManualGuide.Text = "解析したいURLを1行1件で貼り付け、上部の「一括解析を実行」をクリックしてください。"
        Me.lblManualGuide.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblManualGuide.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblManualGuide.Margin = New System.Windows.Forms.Padding(0)
        Me.lblManualGuide.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!)
        Me.lblManualGuide.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblManualGuide.Appearance.Options.UseFont = True
        Me.lblManualGuide.Appearance.Options.UseTextOptions = True
        '
        'txtManualUrls
        '
        Me.txtManualUrls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtManualUrls.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtManualUrls.Properties.WordWrap = False
        Me.txtManualUrls.Properties.NullValuePrompt = "https://example.com/article-1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "https://example.com/article-2"
        Me.txtManualUrls.Properties.NullValuePromptShowForEmptyValue = True
        '
        'pnlSummaryWrapper
        '
        Me.pnlSummaryWrapper.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSummaryWrapper.Height = 40
        Me.pnlSummaryWrapper.BackColor = System.Drawing.Color.Transparent
        Me.pnlSummaryWrapper.Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.pnlSummaryWrapper.Controls.Add(Me.pnlSummaryBar)
        '
        'pnlSummaryBar
        '
        Me.pnlSummaryBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSummaryBar.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
        Me.pnlSummaryBar.Controls.Add(Me.lblSummaryBar)
        '
        'lblSummaryBar
        '
        Me.lblSummaryBar.AllowHtmlString = True
        Me.lblSummaryBar.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblSummaryBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSummaryBar.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.lblSummaryBar.Text = "<color=#64748B>解析成功:</color> <b>- / -</b>  <color=#CBD5E1>｜</color>  <color=#64" &
    "748B>平均文字数:</color> <b>-</b>  <color=#CBD5E1>｜</color>  <color=#64748B>中央値:</color" &
    "> <b>-</b>  <color=#CBD5E1>｜</color>  <color=#64748B>範囲:</color> <b>- 〜 -" &
    "</b>"
        Me.lblSummaryBar.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.lblSummaryBar.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblSummaryBar.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.lblSummaryBar.Appearance.Options.UseFont = True
        Me.lblSummaryBar.Appearance.Options.UseTextOptions = True
        '
        'tabResults
        '
        Me.tabResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabResults.SelectedTabPage = Me.pageComparison
        Me.tabResults.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.pageComparison, Me.pageHeadings, Me.pageWordFreq, Me.pageOutline})
        '
        'pageComparison
        '
        Me.pageComparison.Text = "一覧比較"
        Me.pageComparison.Controls.Add(Me.gridComparison)
        Me.pageComparison.Controls.Add(Me.dockComparisonBar)
        '
        'gridComparison
        '
        Me.gridComparison.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridComparison.MainView = Me.viewComparison
        Me.gridComparison.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.viewComparison})
        '
        'viewComparison
        '
        Me.viewComparison.GridControl = Me.gridComparison
        Me.viewComparison.Name = "viewComparison"
        '
        'pageHeadings
        '
        Me.pageHeadings.Text = "見出しツリー"
        Me.pageHeadings.Controls.Add(Me.treeHeadings)
        Me.pageHeadings.Controls.Add(Me.dockHeadingsBar)
        '
        'treeHeadings
        '
        Me.treeHeadings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeHeadings.Name = "treeHeadings"
        '
        'pageWordFreq
        '
        Me.pageWordFreq.Text = "頻出語ランキング"
        Me.pageWordFreq.Controls.Add(Me.gridWordFreq)
        Me.pageWordFreq.Controls.Add(Me.dockWordsBar)
        '
        'gridWordFreq
        '
        Me.gridWordFreq.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridWordFreq.MainView = Me.viewWordFreq
        Me.gridWordFreq.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.viewWordFreq})
        '
        'viewWordFreq
        '
        Me.viewWordFreq.GridControl = Me.gridWordFreq
        Me.viewWordFreq.Name = "viewWordFreq"
        '
        'pageOutline
        '
        Me.pageOutline.Text = "構成案たたき台"
        Me.pageOutline.Controls.Add(Me.txtOutlineDraft)
        Me.pageOutline.Controls.Add(Me.dockOutlineBar)
        '
        'txtOutlineDraft
        '
        Me.txtOutlineDraft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtOutlineDraft.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtOutlineDraft.Properties.WordWrap = True
        Me.txtOutlineDraft.Properties.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.5!)
        Me.txtOutlineDraft.Properties.Appearance.Options.UseFont = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1020, 760)
        Me.MinimumSize = New System.Drawing.Size(900, 640)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "検索上位サイト 見出し・共起語リサーチャー by WELDALIA"
        Me.Controls.Add(Me.splitMain)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        CType(Me.barManager, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.riStatusProgress, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.riBrowserUrl, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.riExcludeSearchQuery, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.riOutlineFormat, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupComparison, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupHeadings, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupWordFreq, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupOutline, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupManualUrls, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.splitMain, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabSource, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtKeyword.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlWebViewHost, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtManualUrls.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlSummaryBar, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabResults, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridComparison, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.viewComparison, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.treeHeadings, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridWordFreq, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.viewWordFreq, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOutlineDraft.Properties, ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        Me.tabSource.ResumeLayout(False)
        Me.pageGoogleSearch.ResumeLayout(False)
        Me.pageManualUrls.ResumeLayout(False)
        Me.tblSearchControls.ResumeLayout(False)
        Me.tblSearchControls.PerformLayout()
        Me.tblSearchInputRow.ResumeLayout(False)
        Me.tblSearchInputRow.PerformLayout()
        Me.tblManualGuide.ResumeLayout(False)
        Me.tblManualGuide.PerformLayout()
        Me.pnlSummaryWrapper.ResumeLayout(False)
        Me.pnlSummaryBar.ResumeLayout(False)
        Me.tabResults.ResumeLayout(False)
        Me.pageComparison.ResumeLayout(False)
        Me.pageHeadings.ResumeLayout(False)
        Me.pageWordFreq.ResumeLayout(False)
        Me.pageOutline.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
