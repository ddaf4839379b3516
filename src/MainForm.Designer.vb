Partial Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Friend WithEvents tooltipController As DevExpress.Utils.ToolTipController
    Friend WithEvents barManager As DevExpress.XtraBars.BarManager
    Friend WithEvents barMainMenu As DevExpress.XtraBars.Bar
    Friend WithEvents barToolbar As DevExpress.XtraBars.Bar
    Friend WithEvents barStatus As DevExpress.XtraBars.Bar
    Friend WithEvents barBrowserNav As DevExpress.XtraBars.Bar
    Friend WithEvents barManualUrls As DevExpress.XtraBars.Bar
    Friend WithEvents barComparisonTab As DevExpress.XtraBars.Bar
    Friend WithEvents barHeadingsTab As DevExpress.XtraBars.Bar
    Friend WithEvents barWordsTab As DevExpress.XtraBars.Bar
    Friend WithEvents barOutlineTab As DevExpress.XtraBars.Bar
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents dockBrowserBar As DevExpress.XtraBars.StandaloneBarDockControl
    Friend WithEvents dockManualBar As DevExpress.XtraBars.StandaloneBarDockControl
    Friend WithEvents dockComparisonBar As DevExpress.XtraBars.StandaloneBarDockControl
    Friend WithEvents dockHeadingsBar As DevExpress.XtraBars.StandaloneBarDockControl
    Friend WithEvents dockWordsBar As DevExpress.XtraBars.StandaloneBarDockControl
    Friend WithEvents dockOutlineBar As DevExpress.XtraBars.StandaloneBarDockControl
End Class
