Partial Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm


    Friend WithEvents bbiCtxTreeCopyNodeMd As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCtxTreeOpenUrl As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCtxTreeCopyUrl As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents popupWordFreq As DevExpress.XtraBars.PopupMenu
    Friend WithEvents bbiCtxWordCopyWord As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCtxWordCopyTop20 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCtxWordSearchInTree As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCtxWordExclude As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCtxWordResetExclusions As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents popupOutline As DevExpress.XtraBars.PopupMenu
    Friend WithEvents bbiCtxOutlineCopySel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCtxOutlineSelectAll As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents popupManualUrls As DevExpress.XtraBars.PopupMenu
    Friend WithEvents bbiCtxManualCopySel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCtxManualSelectAll As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents splitMain As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents tabSource As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents pageGoogleSearch As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageManualUrls As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tblSearchControls As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tblSearchInputRow As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtKeyword As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btnGoogleSearch As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblSearchHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlWebViewHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblManualGuide As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblManualGuide As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtManualUrls As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents pnlSummaryWrapper As System.Windows.Forms.Panel
    Friend WithEvents pnlSummaryBar As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblSummaryBar As DevExpress.XtraEditors.LabelControl
    Friend WithEvents tabResults As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents pageComparison As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageHeadings As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageWordFreq As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageOutline As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents gridComparison As DevExpress.XtraGrid.GridControl
    Friend WithEvents viewComparison As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents treeHeadings As DevExpress.XtraTreeList.TreeList
    Friend WithEvents gridWordFreq As DevExpress.XtraGrid.GridControl
End Class
