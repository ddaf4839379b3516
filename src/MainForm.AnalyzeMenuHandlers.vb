' Menu and bar item handlers that switch the source tab where needed and then await the form's
' matching SERP analysis, URL preview or manual-URL analysis routine.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports SerpHeadingAnalyzer.Models
Imports SerpHeadingAnalyzer.Services

Partial Public Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' As an Async Sub event handler, it returns to the UI at the first Await, and any exception
    ''' from the awaited routine is raised on the UI context.
    ''' </summary>
    Private Async Sub bbiAnalyzeSerp_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiAnalyzeSerp.ItemClick
        tabSource.SelectedTabPage = pageGoogleSearch
        Await ExecuteSerpAnalysisAsync()
    End Sub

    Private Async Sub bbiPreviewExtractedUrls_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiPreviewExtractedUrls.ItemClick
        tabSource.SelectedTabPage = pageGoogleSearch
        Await PreviewExtractedUrlsAsync()
    End Sub

    ''' <summary>
    ''' Unlike the menu preview handler, this one leaves the selected source tab unchanged.
    ''' </summary>
    Private Async Sub bbiBarPreviewUrls_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiBarPreviewUrls.ItemClick
        Await PreviewExtractedUrlsAsync()
    End Sub

    Private Async Sub bbiAnalyzeManualUrls_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiAnalyzeManualUrls.ItemClick
        ' Selects the manual URLs page before running the analysis.
        tabSource.SelectedTabPage = pageManualUrls
        Await ExecuteManualUrlsAnalysisAsync()
    End Sub

End Class
