Partial Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

#Region "MenuBar"

    Friend WithEvents bsiFile As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bsiAnalyze As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bsiEdit As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bsiView As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bsiHelp As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bbiExportComparisonCsv As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiExportHeadingsCsv As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiExportWordsCsv As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSaveOutline As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiExit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiGoogleSearch As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiAnalyzeSerp As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiPreviewExtractedUrls As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiAnalyzeManualUrls As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiRunActiveAnalysis As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCancelAnalysis As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSettings As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopyComparisonTsv As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopyHeadingsMd As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopyWordsTsv As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopyOutline As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiPasteUrls As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCleanUrls As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiClearUrls As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSaveCurrentTab As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopyCurrentTab As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiShowTabComparison As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiShowTabHeadings As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiShowTabWordFreq As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiShowTabOutline As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiExpandAllHeadings As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCollapseAllHeadings As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiRegenerateOutline As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenManual As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCheckLatestVersion As DevExpress.XtraBars.BarButtonItem

#End Region

End Class
