<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutForm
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

    Friend WithEvents tblRoot As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblHeader As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents picIcon As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents lblProductName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblVersion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlBody As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblBody As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents hlLatestVersion As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents hlOfficialSite As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents lblCopyright As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlFooter As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnClose As DevExpress.XtraEditors.SimpleButton

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        tblRoot = New TableLayoutPanel()
        pnlHeader = New DevExpress.XtraEditors.PanelControl()
        tblHeader = New TableLayoutPanel()
        picIcon = New DevExpress.XtraEditors.PictureEdit()
        lblProductName = New DevExpress.XtraEditors.LabelControl()
        lblVersion = New DevExpress.XtraEditors.LabelControl()
        pnlBody = New DevExpress.XtraEditors.PanelControl()
        tblBody = New TableLayoutPanel()
        lblDescription = New DevExpress.XtraEditors.LabelControl()
        hlLatestVersion = New DevExpress.XtraEditors.HyperlinkLabelControl()
        hlOfficialSite = New DevExpress.XtraEditors.HyperlinkLabelControl()
        lblCopyright = New DevExpress.XtraEditors.LabelControl()
        pnlFooter = New DevExpress.XtraEditors.PanelControl()
        btnClose = New DevExpress.XtraEditors.SimpleButton()
        CType(pnlHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(picIcon.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(pnlBody, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(pnlFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        tblRoot.SuspendLayout()
        pnlHeader.SuspendLayout()
        tblHeader.SuspendLayout()
        pnlBody.SuspendLayout()
        tblBody.SuspendLayout()
        pnlFooter.SuspendLayout()
        SuspendLayout()
        ' 
        ' tblRoot
        ' 
        tblRoot.Dock = DockStyle.Fill
        tblRoot.BackColor = Color.Transparent
        tblRoot.ColumnCount = 1
        tblRoot.RowCount = 3
        tblRoot.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        tblRoot.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tblRoot.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        tblRoot.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tblRoot.Controls.Add(pnlHeader, 0, 0)
        tblRoot.Controls.Add(pnlBody, 0, 1)
        tblRoot.Controls.Add(pnlFooter, 0, 2)
        ' 
        ' pnlHeader
        ' 
        pnlHeader.Dock = DockStyle.Fill
        pnlHeader.AutoSize = True
        pnlHeader.AutoSizeMode = AutoSizeMode.GrowAndShrink
        pnlHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pnlHeader.Margin = New Padding(0)
        pnlHeader.Controls.Add(tblHeader)
        ' 
        ' tblHeader
        ' 
        tblHeader.Dock = DockStyle.Fill
        tblHeader.AutoSize = True
        tblHeader.AutoSizeMode = AutoSizeMode.GrowAndShrink
        tblHeader.BackColor = Color.Transparent
        tblHeader.Padding = New Padding(18, 16, 18, 12)
        tblHeader.ColumnCount = 2
        tblHeader.RowCount = 2
        tblHeader.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tblHeader.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        tblHeader.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tblHeader.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tblHeader.Controls.Add(picIcon, 0, 0)
        tblHeader.SetRowSpan(picIcon, 2)
        tblHeader.Controls.Add(lblProductName, 1, 0)
        tblHeader.Controls.Add(lblVersion, 1, 1)
        ' 
        ' picIcon
        ' 
        picIcon.Size = New Size(36, 36)
        picIcon.MinimumSize = New Size(36, 36)
        picIcon.Margin = New Padding(0, 2, 12, 0)
        picIcon.Properties.Appearance.BackColor = Color.Transparent
        picIcon.Properties.Appearance.Options.UseBackColor = True
        picIcon.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        picIcon.Properties.ReadOnly = True
        picIcon.Properties.ShowMenu = False
        picIcon.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        ' 
        ' lblProductName
        ' 
        lblProductName.Text = "検索上位サイト 見出し・共起語リサーチャー by WELDALIA"
        lblProductName.Dock = DockStyle.Fill
        lblProductName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblProductName.Margin = New Padding(0, 0, 0, 4)
        lblProductName.Appearance.Font = New Font("Yu Gothic UI", 11F, FontStyle.Bold)
        lblProductName.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        lblProductName.Appearance.Options.UseFont = True
        lblProductName.Appearance.Options.UseTextOptions = True
        ' 
        ' lblVersion
        ' 
        lblVersion.Text = "バージョン 1.0.0"
        lblVersion.Dock = DockStyle.Fill
        lblVersion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblVersion.Margin = New Padding(0)
        lblVersion.Appearance.Font = New Font("Yu Gothic UI", 9F, FontStyle.Regular)
        lblVersion.Appearance.ForeColor = Color.FromArgb(100, 116, 139)
        lblVersion.Appearance.Options.UseFont = True
        lblVersion.Appearance.Options.UseForeColor = True
        ' 
        ' pnlBody
        ' 
        pnlBody.Dock = DockStyle.Fill
        pnlBody.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pnlBody.Margin = New Padding(0)
        pnlBody.Controls.Add(tblBody)
        ' 
        ' tblBody
        ' 
        tblBody.Dock = DockStyle.Fill
        tblBody.BackColor = Color.Transparent
        tblBody.Padding = New Padding(20, 10, 20, 12)
        tblBody.ColumnCount = 1
        tblBody.RowCount = 4
        tblBody.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        tblBody.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tblBody.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tblBody.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tblBody.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        tblBody.Controls.Add(lblDescription, 0, 0)
        tblBody.Controls.Add(hlLatestVersion, 0, 1)
        tblBody.Controls.Add(hlOfficialSite, 0, 2)
        tblBody.Controls.Add(lblCopyright, 0, 3)
        ' 
        ' lblDescription
        ' 
        lblDescription.Text = "Google検索上位サイトまたは指定したURL群を一括解析し、H1〜H3見出し構成・本文文字数統計・共起語候補ランキング・記事構成案たたき台を作成できる無料のWindowsリサーチソフトです。"
        lblDescription.Dock = DockStyle.Fill
        lblDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblDescription.Margin = New Padding(0, 0, 0, 14)
        lblDescription.Appearance.Font = New Font("Yu Gothic UI", 9F)
        lblDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        lblDescription.Appearance.Options.UseFont = True
        lblDescription.Appearance.Options.UseTextOptions = True
        ' 
        ' hlLatestVersion
        ' 
        hlLatestVersion.AllowHtmlString = True
        hlLatestVersion.Text = "最新版の確認：<href=https://weldalia-web.example/freesoft/>https://weldalia-web.example/freesoft/</href>"
        hlLatestVersion.Dock = DockStyle.Fill
        hlLatestVersion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        hlLatestVersion.Margin = New Padding(0, 0, 0, 6)
        hlLatestVersion.Appearance.Font = New Font("Yu Gothic UI", 9F)
        hlLatestVersion.Appearance.Options.UseFont = True
        ' 
        ' hlOfficialSite
        ' 
        hlOfficialSite.AllowHtmlString = True
        hlOfficialSite.Text = "提供：HP作成ソフト <href=https://weldalia-web.example/>WELDALIA（https://weldalia-web.example/）</href>"
        hlOfficialSite.Dock = DockStyle.Fill
        hlOfficialSite.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        hlOfficialSite.Margin = New Padding(0, 0, 0, 12)
        hlOfficialSite.Appearance.Font = New Font("Yu Gothic UI", 9F)
        hlOfficialSite.Appearance.Options.UseFont = True
        ' 
        ' lblCopyright
        ' 
        lblCopyright.Text = "Copyright (C) WELDALIA"
        lblCopyright.Dock = DockStyle.Bottom
        lblCopyright.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblCopyright.Margin = New Padding(0)
        lblCopyright.Appearance.Font = New Font("Yu Gothic UI", 8.5F)
        lblCopyright.Appearance.ForeColor = Color.FromArgb(100, 116, 139)
        lblCopyright.Appearance.Options.UseFont = True
        lblCopyright.Appearance.Options.UseForeColor = True
        ' 
        ' pnlFooter
        ' 
        pnlFooter.Dock = DockStyle.Fill
        pnlFooter.Height = 52
        pnlFooter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pnlFooter.Padding = New Padding(16, 10, 18, 10)
        pnlFooter.Margin = New Padding(0)
        pnlFooter.Controls.Add(btnClose)
        ' 
        ' btnClose
        ' 
        btnClose.Text = "閉じる"
        btnClose.DialogResult = DialogResult.OK
        btnClose.Dock = DockStyle.Right
        btnClose.Size = New Size(108, 32)
        ' 
        ' AboutForm
        ' 
        AcceptButton = btnClose
        CancelButton = btnClose
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        ClientSize = New Size(540, 320)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Text = "バージョン情報"
        Controls.Add(tblRoot)
        CType(pnlHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(picIcon.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(pnlBody, System.ComponentModel.ISupportInitialize).EndInit()
        CType(pnlFooter, System.ComponentModel.ISupportInitialize).EndInit()
        tblRoot.ResumeLayout(False)
        tblRoot.PerformLayout()
        pnlHeader.ResumeLayout(False)
        pnlHeader.PerformLayout()
        tblHeader.ResumeLayout(False)
        tblHeader.PerformLayout()
        pnlBody.ResumeLayout(False)
        tblBody.ResumeLayout(False)
        tblBody.PerformLayout()
        pnlFooter.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

End Class
