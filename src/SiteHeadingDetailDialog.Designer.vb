<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SiteHeadingDetailDialog
    Inherits DevExpress.XtraEditors.XtraForm

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tblRoot As TableLayoutPanel
    Friend WithEvents pnlHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblHeader As TableLayoutPanel
    Friend WithEvents lblHeaderMeta As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblHeaderTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlMeta As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblMeta As TableLayoutPanel
    Friend WithEvents lblUrlCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents tblUrlRow As TableLayoutPanel
    Friend WithEvents txtUrl As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btnOpenBrowser As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCopyUrl As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblMetricsSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblMetaDescCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtMetaDescription As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents pnlHeadingsArea As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblHeadingsHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents treeSiteHeadings As DevExpress.XtraTreeList.TreeList
    Friend WithEvents pnlFooter As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblFooter As TableLayoutPanel
    Friend WithEvents btnCopyMarkdown As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblCopyFeedback As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnClose As DevExpress.XtraEditors.SimpleButton

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.tblRoot = New TableLayoutPanel()
        Me.pnlHeader = New DevExpress.XtraEditors.PanelControl()
        Me.tblHeader = New TableLayoutPanel()
        Me.lblHeaderMeta = New DevExpress.XtraEditors.LabelControl()
        Me.lblHeaderTitle = New DevExpress.XtraEditors.LabelControl()
        Me.pnlMeta = New DevExpress.XtraEditors.PanelControl()
        Me.tblMeta = New TableLayoutPanel()
        Me.lblUrlCaption = New DevExpress.XtraEditors.LabelControl()
        Me.tblUrlRow = New TableLayoutPanel()
        Me.txtUrl = New DevExpress.XtraEditors.TextEdit()
        Me.btnOpenBrowser = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCopyUrl = New DevExpress.XtraEditors.SimpleButton()
        Me.lblMetricsSummary = New DevExpress.XtraEditors.LabelControl()
        Me.lblMetaDescCaption = New DevExpress.XtraEditors.LabelControl()
        Me.txtMetaDescription = New DevExpress.XtraEditors.MemoEdit()
        Me.pnlHeadingsArea = New DevExpress.XtraEditors.PanelControl()
        Me.lblHeadingsHeader = New DevExpress.XtraEditors.LabelControl()
        Me.treeSiteHeadings = New DevExpress.XtraTreeList.TreeList()
        Me.pnlFooter = New DevExpress.XtraEditors.PanelControl()
        Me.tblFooter = New TableLayoutPanel()
        Me.btnCopyMarkdown = New DevExpress.XtraEditors.SimpleButton()
        Me.lblCopyFeedback = New DevExpress.XtraEditors.LabelControl()
        Me.btnClose = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.pnlHeader, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlMeta, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUrl.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMetaDescription.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlHeadingsArea, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.treeSiteHeadings, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlFooter, ComponentModel.ISupportInitialize).BeginInit()
        Me.tblRoot.SuspendLayout()
        Me.pnlHeader.SuspendLayout()
        Me.tblHeader.SuspendLayout()
        Me.pnlMeta.SuspendLayout()
        Me.tblMeta.SuspendLayout()
        Me.tblUrlRow.SuspendLayout()
        Me.pnlHeadingsArea.SuspendLayout()
        Me.pnlFooter.SuspendLayout()
        Me.tblFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'tblRoot
        '
        Me.tblRoot.Dock = DockStyle.Fill
        Me.tblRoot.BackColor = Color.Transparent
        Me.tblRoot.ColumnCount = 1
        Me.tblRoot.RowCount = 4
        Me.tblRoot.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.tblRoot.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblRoot.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblRoot.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.tblRoot.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblRoot.Controls.Add(Me.pnlHeader, 0, 0)
        Me.tblRoot.Controls.Add(Me.pnlMeta, 0, 1)
        Me.tblRoot.Controls.Add(Me.pnlHeadingsArea, 0, 2)
        Me.tblRoot.Controls.Add(Me.pnlFooter, 0, 3)
        '
        'pnlHeader
        '
        Me.pnlHeader.Dock = DockStyle.Fill
        Me.pnlHeader.AutoSize = True
        Me.pnlHeader.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlHeader.Margin = New Padding(0)
        Me.pnlHeader.Controls.Add(Me.tblHeader)
        '
        'tblHeader
        '
        Me.tblHeader.Dock = DockStyle.Fill
        Me.tblHeader.AutoSize = True
        Me.tblHeader.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblHeader.BackColor = Color.Transparent
        Me.tblHeader.Padding = New Padding(16, 12, 16, 6)
        Me.tblHeader.ColumnCount = 1
        Me.tblHeader.RowCount = 2
        Me.tblHeader.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.tblHeader.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblHeader.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblHeader.Controls.Add(Me.lblHeaderMeta, 0, 0)
        Me.tblHeader.Controls.Add(Me.lblHeaderTitle, 0, 1)
        '
        'lblHeaderMeta
        '
        Me.lblHeaderMeta.Text = "順位・ドメイン・ステータス"
        Me.lblHeaderMeta.Dock = DockStyle.Fill
        Me.lblHeaderMeta.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblHeaderMeta.Margin = New Padding(0, 0, 0, 3)
        Me.lblHeaderMeta.Appearance.Font = New Font("Yu Gothic UI", 8.5!, FontStyle.Regular)
        Me.lblHeaderMeta.Appearance.ForeColor = Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblHeaderMeta.Appearance.Options.UseFont = True
        Me.lblHeaderMeta.Appearance.Options.UseForeColor = True
        '
        'lblHeaderTitle
        '
        Me.lblHeaderTitle.Text = "ページタイトル"
        Me.lblHeaderTitle.Dock = DockStyle.Fill
        Me.lblHeaderTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblHeaderTitle.Margin = New Padding(0)
        Me.lblHeaderTitle.Appearance.Font = New Font("Yu Gothic UI", 10.5!, FontStyle.Bold)
        Me.lblHeaderTitle.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblHeaderTitle.Appearance.Options.UseFont = True
        Me.lblHeaderTitle.Appearance.Options.UseTextOptions = True
        '
        'pnlMeta
        '
        Me.pnlMeta.Dock = DockStyle.Fill
        Me.pnlMeta.AutoSize = True
        Me.pnlMeta.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlMeta.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlMeta.Margin = New Padding(0)
        Me.pnlMeta.Controls.Add(Me.tblMeta)
        '
        'tblMeta
        '
        Me.tblMeta.Dock = DockStyle.Fill
        Me.tblMeta.AutoSize = True
        Me.tblMeta.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblMeta.BackColor = Color.Transparent
        Me.tblMeta.Padding = New Padding(16, 4, 16, 8)
        Me.tblMeta.ColumnCount = 1
        Me.tblMeta.RowCount = 5
        Me.tblMeta.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.tblMeta.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblMeta.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblMeta.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblMeta.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblMeta.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        '
        'lblUrlCaption
        '
        Me.lblUrlCaption.Text = "URL"
        Me.lblUrlCaption.Margin = New Padding(0, 0, 0, 2)
        Me.lblUrlCaption.Appearance.Font = New Font("Yu Gothic UI", 8.5!, FontStyle.Bold)
        Me.lblUrlCaption.Appearance.Options.UseFont = True
        '
        'tblUrlRow
        '
        Me.tblUrlRow.Dock = DockStyle.Fill
        Me.tblUrlRow.AutoSize = True
        Me.tblUrlRow.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblUrlRow.BackColor = Color.Transparent
        Me.tblUrlRow.Margin = New Padding(0, 0, 0, 8)
        Me.tblUrlRow.ColumnCount = 3
        Me.tblUrlRow.RowCount = 1
        Me.tblUrlRow.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.tblUrlRow.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.tblUrlRow.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.tblUrlRow.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblUrlRow.Controls.Add(Me.txtUrl, 0, 0)
        Me.tblUrlRow.Controls.Add(Me.btnOpenBrowser, 1, 0)
        Me.tblUrlRow.Controls.Add(Me.btnCopyUrl, 2, 0)
        '
        'txtUrl
        '
        Me.txtUrl.Anchor = CType((AnchorStyles.Left Or AnchorStyles.Right), AnchorStyles)
        Me.txtUrl.Margin = New Padding(0, 0, 6, 0)
        Me.txtUrl.Properties.ReadOnly = True
        '
        'btnOpenBrowser
        '
        Me.btnOpenBrowser.Text = "ブラウザで開く"
        Me.btnOpenBrowser.Size = New Size(146, 28)
        Me.btnOpenBrowser.Margin = New Padding(0, 0, 6, 0)
        '
        'btnCopyUrl
        '
        Me.btnCopyUrl.Text = "URLコピー"
        Me.btnCopyUrl.Size = New Size(124, 28)
        Me.btnCopyUrl.Margin = New Padding(0)
        '
        'lblMetricsSummary
        '
        Me.lblMetricsSummary.AllowHtmlString = True
        Me.lblMetricsSummary.Dock = DockStyle.Fill
        Me.lblMetricsSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblMetricsSummary.Margin = New Padding(0, 0, 0, 8)
        Me.lblMetricsSummary.Padding = New Padding(2, 4, 2, 4)
        Me.lblMetricsSummary.Appearance.Font = New Font("Yu Gothic UI", 9.0!)
        Me.lblMetricsSummary.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblMetricsSummary.Appearance.Options.UseFont = True
        Me.lblMetricsSummary.Appearance.Options.UseTextOptions = True
        '
        'lblMetaDescCaption
        '
        Me.lblMetaDescCaption.Text = "メタディスクリプション"
        Me.lblMetaDescCaption.Margin = New Padding(0, 0, 0, 2)
        Me.lblMetaDescCaption.Appearance.Font = New Font("Yu Gothic UI", 8.5!, FontStyle.Bold)
        Me.lblMetaDescCaption.Appearance.Options.UseFont = True
        '
        'txtMetaDescription
        '
        Me.txtMetaDescription.Dock = DockStyle.Fill
        Me.txtMetaDescription.Height = 56
        Me.txtMetaDescription.MinimumSize = New Size(0, 56)
        Me.txtMetaDescription.Margin = New Padding(0)
        Me.txtMetaDescription.Properties.ReadOnly = True
        Me.txtMetaDescription.Properties.ScrollBars = Windows.Forms.ScrollBars.Vertical
        Me.txtMetaDescription.Properties.WordWrap = True
        Me.tblMeta.Controls.Add(Me.lblUrlCaption, 0, 0)
        Me.tblMeta.Controls.Add(Me.tblUrlRow, 0, 1)
        Me.tblMeta.Controls.Add(Me.lblMetricsSummary, 0, 2)
        Me.tblMeta.Controls.Add(Me.lblMetaDescCaption, 0, 3)
        Me.tblMeta.Controls.Add(Me.txtMetaDescription, 0, 4)
        '
        'pnlHeadingsArea
        '
        Me.pnlHeadingsArea.Dock = DockStyle.Fill
        Me.pnlHeadingsArea.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlHeadingsArea.Padding = New Padding(16, 6, 16, 6)
        Me.pnlHeadingsArea.Margin = New Padding(0)
        Me.pnlHeadingsArea.Controls.Add(Me.treeSiteHeadings)
        Me.pnlHeadingsArea.Controls.Add(Me.lblHeadingsHeader)
        '
        'lblHeadingsHeader
        '
        Me.lblHeadingsHeader.Text = "見出し構成（H1〜H3）"
        Me.lblHeadingsHeader.Dock = DockStyle.Top
        Me.lblHeadingsHeader.Padding = New Padding(0, 0, 0, 5)
        Me.lblHeadingsHeader.Appearance.Font = New Font("Yu Gothic UI", 9.0!, FontStyle.Bold)
        Me.lblHeadingsHeader.Appearance.Options.UseFont = True
        '
        'treeSiteHeadings
        '
        Me.treeSiteHeadings.Dock = DockStyle.Fill
        Me.treeSiteHeadings.Name = "treeSiteHeadings"
        '
        'pnlFooter
        '
        Me.pnlFooter.Dock = DockStyle.Fill
        Me.pnlFooter.AutoSize = True
        Me.pnlFooter.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlFooter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlFooter.Padding = New Padding(16, 8, 16, 12)
        Me.pnlFooter.Margin = New Padding(0)
        Me.pnlFooter.Controls.Add(Me.tblFooter)
        '
        'tblFooter
        '
        Me.tblFooter.Dock = DockStyle.Fill
        Me.tblFooter.AutoSize = True
        Me.tblFooter.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblFooter.BackColor = Color.Transparent
        Me.tblFooter.ColumnCount = 3
        Me.tblFooter.RowCount = 1
        Me.tblFooter.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.tblFooter.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.tblFooter.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.tblFooter.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblFooter.Controls.Add(Me.btnCopyMarkdown, 0, 0)
        Me.tblFooter.Controls.Add(Me.lblCopyFeedback, 1, 0)
        Me.tblFooter.Controls.Add(Me.btnClose, 2, 0)
        '
        'btnCopyMarkdown
        '
        Me.btnCopyMarkdown.Text = "見出しをMarkdownコピー"
        Me.btnCopyMarkdown.Size = New Size(216, 30)
        Me.btnCopyMarkdown.Margin = New Padding(0, 0, 10, 0)
        '
        'lblCopyFeedback
        '
        Me.lblCopyFeedback.Text = ""
        Me.lblCopyFeedback.Dock = DockStyle.Fill
        Me.lblCopyFeedback.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblCopyFeedback.Appearance.ForeColor = Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(123, Byte), Integer))
        Me.lblCopyFeedback.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblCopyFeedback.Appearance.Options.UseForeColor = True
        Me.lblCopyFeedback.Appearance.Options.UseTextOptions = True
        '
        'btnClose
        '
        Me.btnClose.Text = "閉じる"
        Me.btnClose.DialogResult = DialogResult.OK
        Me.btnClose.Size = New Size(104, 30)
        Me.btnClose.Margin = New Padding(0)
        '
        'SiteHeadingDetailDialog
        '
        Me.AcceptButton = Me.btnClose
        Me.CancelButton = Me.btnClose
        Me.AutoScaleDimensions = New SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New Size(720, 560)
        Me.MinimumSize = New Size(560, 440)
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        Me.Text = "サイト解析詳細"
        Me.Controls.Add(Me.tblRoot)
        CType(Me.pnlHeader, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlMeta, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUrl.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMetaDescription.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlHeadingsArea, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.treeSiteHeadings, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlFooter, ComponentModel.ISupportInitialize).EndInit()
        Me.tblRoot.ResumeLayout(False)
        Me.tblRoot.PerformLayout()
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        Me.tblHeader.ResumeLayout(False)
        Me.tblHeader.PerformLayout()
        Me.pnlMeta.ResumeLayout(False)
        Me.pnlMeta.PerformLayout()
        Me.tblMeta.ResumeLayout(False)
        Me.tblMeta.PerformLayout()
        Me.tblUrlRow.ResumeLayout(False)
        Me.tblUrlRow.PerformLayout()
        Me.pnlHeadingsArea.ResumeLayout(False)
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlFooter.PerformLayout()
        Me.tblFooter.ResumeLayout(False)
        Me.tblFooter.PerformLayout()
        Me.ResumeLayout(False)
    End Sub

End Class
