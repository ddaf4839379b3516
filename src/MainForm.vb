' Declares the designer-held state of the main DevExpress form: constants, runtime fields and the
' toolbar, status-bar and context-menu items. The constants hold three web page addresses and two
' labels naming the plain-text and Markdown outline formats. The runtime fields cover an embedded
' WebView2 browser, two separately cancellable background operations with their busy flags, a
' settings-restore flag and cached fonts. The remaining fields are bar items declared WithEvents
' so that handler methods can attach to them through Handles clauses.
Imports System.Threading
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraTreeList
Imports Microsoft.Web.WebView2.WinForms
Imports SerpHeadingAnalyzer.Models
Imports SerpHeadingAnalyzer.Services

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Compile-time constants, so any change to these addresses needs a rebuild.
    ''' </summary>
    Private Const LatestVersionUrl As String = "https://tools-vendor.example/freesoft/"
    Private Const OfficialSiteUrl As String = "https://tools-vendor.example/"
    Private Const OnlineManualUrl As String = "https://tools-vendor.example/help/serp-heading-analyzer.html"
    ''' <summary>
    ''' Display labels for the two outline output formats, kept as named constants so the same text
    ''' is used wherever a format is chosen or compared.
    ''' </summary>
    Private Const OutlineFormatPlainText As String = "テキスト形式 (.txt)"
    Private Const OutlineFormatMarkdownText As String = "Markdown形式 (.md)"

    ''' <summary>
    ''' The ready flag is a separate Boolean from the control field, so a non-null _webView does not
    ''' by itself show readiness.
    ''' </summary>
    Private _webView As WebView2
    Private _isWebViewReady As Boolean
    ''' <summary>
    ''' Analysis and URL extraction each get their own CancellationTokenSource and busy flag, so
    ''' either can be cancelled without touching the other.
    ''' </summary>
    Private _analysisCts As CancellationTokenSource
    Private _isAnalyzing As Boolean
    Private _isExtractingUrls As Boolean
    Private _extractionCts As CancellationTokenSource

    Private _isRestoringSettings As Boolean
    ''' <summary>
    ''' Font holds GDI+ resources and implements IDisposable, so any code that replaces one of these
    ''' cached fonts must dispose the old instance.
    ''' </summary>
    Private _gridBoldFont As Font
    Private _treeSiteFont As Font
    Private _treeHeadingBoldFont As Font
    Private _tooltipFont As Font
    Private _tooltipTitleFont As Font

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' With WithEvents, assigning a new object to one of these fields moves any Handles-bound
    ''' handlers to that object.
    ''' </summary>
    Friend WithEvents bbiOpenOfficialSite As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiAbout As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bsiStatusText As DevExpress.XtraBars.BarStaticItem
    ''' <summary>
    ''' A BarEditItem shows its editor through a RepositoryItem, which is why each bei field here
    ''' has a matching ri field.
    ''' </summary>
    Friend WithEvents beiStatusProgress As DevExpress.XtraBars.BarEditItem
    Friend WithEvents riStatusProgress As DevExpress.XtraEditors.Repository.RepositoryItemProgressBar
    Friend WithEvents bsiSummaryBadge As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents bbiCreditLink As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiBrowserBack As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiBrowserForward As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiBrowserReload As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents beiBrowserUrl As DevExpress.XtraBars.BarEditItem
    Friend WithEvents riBrowserUrl As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents bbiBarPreviewUrls As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiBarPasteUrls As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiBarCleanUrls As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiBarClearUrls As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bsiComparisonHint As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents bbiTabRestoreExcludedSites As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiBarExpandHeadings As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiBarCollapseHeadings As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bsiHeadingsHint As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents beiExcludeSearchQuery As DevExpress.XtraBars.BarEditItem
    Friend WithEvents riExcludeSearchQuery As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents bbiTabResetExcludedWords As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bsiWordsHint As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents beiOutlineFormat As DevExpress.XtraBars.BarEditItem
    Friend WithEvents riOutlineFormat As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents bsiOutlineHint As DevExpress.XtraBars.BarStaticItem
    ''' <summary>
    ''' PopupMenu fields are the context menus. The BarButtonItems that follow each one are declared
    ''' as separate fields.
    ''' </summary>
    Friend WithEvents popupComparison As DevExpress.XtraBars.PopupMenu
    Friend WithEvents bbiCtxCompShowDetail As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCtxCompOpenUrl As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCtxCompCopyUrl As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCtxCompCopyTitle As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCtxCompCopySiteHeadingsMd As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCtxCompExcludeSite As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCtxCompRestoreExcludedSites As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents popupHeadings As DevExpress.XtraBars.PopupMenu
    Friend WithEvents bbiCtxTreeCopyText As DevExpress.XtraBars.BarButtonItem

End Class
