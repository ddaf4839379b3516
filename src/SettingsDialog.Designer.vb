<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SettingsDialog
    Inherits DevExpress.XtraEditors.XtraForm

    'フォームで Dispose によるコンポーネント一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()>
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
    Friend WithEvents tabSettings As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents pageGeneral As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageExclusions As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tblGeneral As TableLayoutPanel
    Friend WithEvents lblTopCount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cboTopCount As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblTopCountNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblTimeout As DevExpress.XtraEditors.LabelControl
    Friend WithEvents spnTimeoutSec As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblTimeoutNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblConcurrency As DevExpress.XtraEditors.LabelControl
    Friend WithEvents spnMaxConcurrency As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblConcurrencyNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblInterval As DevExpress.XtraEditors.LabelControl
    Friend WithEvents spnRequestIntervalMs As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblIntervalNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkExcludeSearchQuery As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents tblExclusions As TableLayoutPanel
    Friend WithEvents lblExcludedDomains As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblExcludedDomainsNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtExcludedDomains As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents lblExcludedWords As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblExcludedWordsNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtExcludedWords As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents pnlFooter As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblFooter As TableLayoutPanel
    Friend WithEvents btnResetDefaults As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOk As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()

        Me.tblRoot = New TableLayoutPanel()
        Me.tabSettings = New DevExpress.XtraTab.XtraTabControl()
        Me.pageGeneral = New DevExpress.XtraTab.XtraTabPage()
        Me.pageExclusions = New DevExpress.XtraTab.XtraTabPage()
        Me.tblGeneral = New TableLayoutPanel()
        Me.lblTopCount = New DevExpress.XtraEditors.LabelControl()
        Me.cboTopCount = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblTopCountNote = New DevExpress.XtraEditors.LabelControl()
        Me.lblTimeout = New DevExpress.XtraEditors.LabelControl()
        Me.spnTimeoutSec = New DevExpress.XtraEditors.SpinEdit()
        Me.lblTimeoutNote = New DevExpress.XtraEditors.LabelControl()
        Me.lblConcurrency = New DevExpress.XtraEditors.LabelControl()
        Me.spnMaxConcurrency = New DevExpress.XtraEditors.SpinEdit()
        Me.lblConcurrencyNote = New DevExpress.XtraEditors.LabelControl()
        Me.lblInterval = New DevExpress.XtraEditors.LabelControl()
        Me.spnRequestIntervalMs = New DevExpress.XtraEditors.SpinEdit()
        Me.lblIntervalNote = New DevExpress.XtraEditors.LabelControl()
        Me.chkExcludeSearchQuery = New DevExpress.XtraEditors.CheckEdit()
        Me.tblExclusions = New TableLayoutPanel()
        Me.lblExcludedDomains = New DevExpress.XtraEditors.LabelControl()
        Me.lblExcludedDomainsNote = New DevExpress.XtraEditors.LabelControl()
        Me.txtExcludedDomains = New DevExpress.XtraEditors.MemoEdit()
        Me.lblExcludedWords = New DevExpress.XtraEditors.LabelControl()
        Me.lblExcludedWordsNote = New DevExpress.XtraEditors.LabelControl()
        Me.txtExcludedWords = New DevExpress.XtraEditors.MemoEdit()
        Me.pnlFooter = New DevExpress.XtraEditors.PanelControl()
        Me.tblFooter = New TableLayoutPanel()
        Me.btnResetDefaults = New DevExpress.XtraEditors.SimpleButton()
        Me.btnOk = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.tabSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboTopCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spnTimeoutSec.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spnMaxConcurrency.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spnRequestIntervalMs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkExcludeSearchQuery.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtExcludedDomains.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtExcludedWords.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tblRoot.SuspendLayout()
        Me.tabSettings.SuspendLayout()
        Me.pageGeneral.SuspendLayout()
        Me.pageExclusions.SuspendLayout()
        Me.tblGeneral.SuspendLayout()
        Me.tblExclusions.SuspendLayout()
        Me.pnlFooter.SuspendLayout()
        Me.tblFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'tblRoot
        '
        Me.tblRoot.Dock = DockStyle.Fill
        Me.tblRoot.BackColor = System.Drawing.Color.Transparent
        Me.tblRoot.Padding = New Padding(12, 12, 12, 0)
        Me.tblRoot.ColumnCount = 1
        Me.tblRoot.RowCount = 2
        Me.tblRoot.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        Me.tblRoot.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        Me.tblRoot.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblRoot.Controls.Add(Me.tabSettings, 0, 0)
        Me.tblRoot.Controls.Add(Me.pnlFooter, 0, 1)
        '
        'tabSettings
        '
        Me.tabSettings.Dock = DockStyle.Fill
        Me.tabSettings.SelectedTabPage = Me.pageGeneral
        Me.tabSettings.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.pageGeneral, Me.pageExclusions})
        '
        'pageGeneral
        '
        Me.pageGeneral.Text = "解析・通信設定"
        Me.pageGeneral.Controls.Add(Me.tblGeneral)
        '
        'pageExclusions
        '
        Me.pageExclusions.Text = "除外ドメイン・共起語"
        Me.pageExclusions.Controls.Add(Me.tblExclusions)
        '
        'tblGeneral
        '
        Me.tblGeneral.Dock = DockStyle.Fill
        Me.tblGeneral.BackColor = System.Drawing.Color.Transparent
        Me.tblGeneral.Padding = New Padding(16, 14, 16, 14)
        Me.tblGeneral.ColumnCount = 2
        Me.tblGeneral.RowCount = 10
        Me.tblGeneral.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.tblGeneral.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        Me.tblGeneral.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblGeneral.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblGeneral.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblGeneral.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblGeneral.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblGeneral.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblGeneral.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblGeneral.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblGeneral.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblGeneral.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        '
        'lblTopCount
        '
        Me.lblTopCount.Text = "解析上限件数："
        Me.lblTopCount.Margin = New Padding(0, 6, 8, 2)
        Me.lblTopCount.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblTopCount.Appearance.Options.UseFont = True
        '
        'cboTopCount
        '
        Me.cboTopCount.Size = New System.Drawing.Size(160, 26)
        Me.cboTopCount.Margin = New Padding(0, 2, 0, 2)
        Me.cboTopCount.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboTopCount.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.cboTopCount.Properties.Items.AddRange(New Object() {"上位5件", "上位10件"})
        Me.cboTopCount.SelectedIndex = 1
        '
        'lblTopCountNote
        '
        Me.lblTopCountNote.Text = "※Google検索結果から抽出する自然検索URLの上限件数です（表示件数に満たない場合は取得可能な件数まで解析します）。"
        Me.lblTopCountNote.Dock = DockStyle.Fill
        Me.lblTopCountNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblTopCountNote.Margin = New Padding(0, 2, 0, 12)
        Me.lblTopCountNote.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.0!)
        Me.lblTopCountNote.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblTopCountNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblTopCountNote.Appearance.Options.UseFont = True
        Me.lblTopCountNote.Appearance.Options.UseForeColor = True
        Me.lblTopCountNote.Appearance.Options.UseTextOptions = True
        '
        'lblTimeout
        '
        Me.lblTimeout.Text = "1サイトの最大待ち時間（秒）："
        Me.lblTimeout.Margin = New Padding(0, 6, 8, 2)
        Me.lblTimeout.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblTimeout.Appearance.Options.UseFont = True
        '
        'spnTimeoutSec
        '
        Me.spnTimeoutSec.Size = New System.Drawing.Size(110, 26)
        Me.spnTimeoutSec.Margin = New Padding(0, 2, 0, 2)
        Me.spnTimeoutSec.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.spnTimeoutSec.Properties.IsFloatValue = False
        Me.spnTimeoutSec.Properties.MinValue = New Decimal(New Integer() {5, 0, 0, 0})
        Me.spnTimeoutSec.Properties.MaxValue = New Decimal(New Integer() {60, 0, 0, 0})
        Me.spnTimeoutSec.Properties.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnTimeoutSec.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'lblTimeoutNote
        '
        Me.lblTimeoutNote.Text = "※1ページを読み込む際の最大待ち時間（5〜60秒／既定：15秒）。読み込みが遅いサイトが多い場合は長めに設定してください。"
        Me.lblTimeoutNote.Dock = DockStyle.Fill
        Me.lblTimeoutNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblTimeoutNote.Margin = New Padding(0, 2, 0, 12)
        Me.lblTimeoutNote.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.0!)
        Me.lblTimeoutNote.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblTimeoutNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblTimeoutNote.Appearance.Options.UseFont = True
        Me.lblTimeoutNote.Appearance.Options.UseForeColor = True
        Me.lblTimeoutNote.Appearance.Options.UseTextOptions = True
        '
        'lblConcurrency
        '
        Me.lblConcurrency.Text = "同時に読み込むサイト数："
        Me.lblConcurrency.Margin = New Padding(0, 6, 8, 2)
        Me.lblConcurrency.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblConcurrency.Appearance.Options.UseFont = True
        '
        'spnMaxConcurrency
        '
        Me.spnMaxConcurrency.Size = New System.Drawing.Size(110, 26)
        Me.spnMaxConcurrency.Margin = New Padding(0, 2, 0, 2)
        Me.spnMaxConcurrency.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.spnMaxConcurrency.Properties.IsFloatValue = False
        Me.spnMaxConcurrency.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnMaxConcurrency.Properties.MaxValue = New Decimal(New Integer() {8, 0, 0, 0})
        Me.spnMaxConcurrency.Properties.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnMaxConcurrency.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'lblConcurrencyNote
        '
        Me.lblConcurrencyNote.Text = "※一度にまとめて読み込むサイト数（1〜8サイト／既定：4サイト）。取得エラーが多い場合は1〜2に下げてください。"
        Me.lblConcurrencyNote.Dock = DockStyle.Fill
        Me.lblConcurrencyNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblConcurrencyNote.Margin = New Padding(0, 2, 0, 12)
        Me.lblConcurrencyNote.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.0!)
        Me.lblConcurrencyNote.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblConcurrencyNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblConcurrencyNote.Appearance.Options.UseFont = True
        Me.lblConcurrencyNote.Appearance.Options.UseForeColor = True
        Me.lblConcurrencyNote.Appearance.Options.UseTextOptions = True
        '
        'lblInterval
        '
        Me.lblInterval.Text = "アクセス間隔（ミリ秒）："
        Me.lblInterval.Margin = New Padding(0, 6, 8, 2)
        Me.lblInterval.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblInterval.Appearance.Options.UseFont = True
        '
        'spnRequestIntervalMs
        '
        Me.spnRequestIntervalMs.Size = New System.Drawing.Size(110, 26)
        Me.spnRequestIntervalMs.Margin = New Padding(0, 2, 0, 2)
        Me.spnRequestIntervalMs.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.spnRequestIntervalMs.Properties.IsFloatValue = False
        Me.spnRequestIntervalMs.Properties.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.spnRequestIntervalMs.Properties.MaxValue = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.spnRequestIntervalMs.Properties.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.spnRequestIntervalMs.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'lblIntervalNote
        '
        Me.lblIntervalNote.Text = "※サイトごとに空ける待機時間（0〜5000／既定：0＝待機なし）。同じサイト内の複数ページを連続解析する場合は300〜1000（0.3〜1秒）をおすすめします。"
        Me.lblIntervalNote.Dock = DockStyle.Fill
        Me.lblIntervalNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblIntervalNote.Margin = New Padding(0, 2, 0, 14)
        Me.lblIntervalNote.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.0!)
        Me.lblIntervalNote.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblIntervalNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblIntervalNote.Appearance.Options.UseFont = True
        Me.lblIntervalNote.Appearance.Options.UseForeColor = True
        Me.lblIntervalNote.Appearance.Options.UseTextOptions = True
        '
        'chkExcludeSearchQuery
        '
        Me.chkExcludeSearchQuery.Properties.Caption = "検索キーワード自体を頻出語ランキングから除外する"
        Me.chkExcludeSearchQuery.Properties.AutoWidth = True
        Me.chkExcludeSearchQuery.Margin = New Padding(0, 4, 0, 0)
        Me.tblGeneral.Controls.Add(Me.lblTopCount, 0, 0)
        Me.tblGeneral.Controls.Add(Me.cboTopCount, 1, 0)
        Me.tblGeneral.Controls.Add(Me.lblTopCountNote, 0, 1)
        Me.tblGeneral.SetColumnSpan(Me.lblTopCountNote, 2)
        Me.tblGeneral.Controls.Add(Me.lblTimeout, 0, 2)
        Me.tblGeneral.Controls.Add(Me.spnTimeoutSec, 1, 2)
        Me.tblGeneral.Controls.Add(Me.lblTimeoutNote, 0, 3)
        Me.tblGeneral.SetColumnSpan(Me.lblTimeoutNote, 2)
        Me.tblGeneral.Controls.Add(Me.lblConcurrency, 0, 4)
        Me.tblGeneral.Controls.Add(Me.spnMaxConcurrency, 1, 4)
        Me.tblGeneral.Controls.Add(Me.lblConcurrencyNote, 0, 5)
        Me.tblGeneral.SetColumnSpan(Me.lblConcurrencyNote, 2)
        Me.tblGeneral.Controls.Add(Me.lblInterval, 0, 6)
        Me.tblGeneral.Controls.Add(Me.spnRequestIntervalMs, 1, 6)
        Me.tblGeneral.Controls.Add(Me.lblIntervalNote, 0, 7)
        Me.tblGeneral.SetColumnSpan(Me.lblIntervalNote, 2)
        Me.tblGeneral.Controls.Add(Me.chkExcludeSearchQuery, 0, 8)
        Me.tblGeneral.SetColumnSpan(Me.chkExcludeSearchQuery, 2)
        '
        'tblExclusions
        '
        Me.tblExclusions.Dock = DockStyle.Fill
        Me.tblExclusions.BackColor = System.Drawing.Color.Transparent
        Me.tblExclusions.Padding = New Padding(16, 12, 16, 12)
        Me.tblExclusions.ColumnCount = 1
        Me.tblExclusions.RowCount = 6
        Me.tblExclusions.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        Me.tblExclusions.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblExclusions.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblExclusions.RowStyles.Add(New RowStyle(SizeType.Percent, 50F))
        Me.tblExclusions.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblExclusions.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblExclusions.RowStyles.Add(New RowStyle(SizeType.Percent, 50F))
        '
        'lblExcludedDomains
        '
        Me.lblExcludedDomains.Text = "除外ドメイン（1行に1ドメイン）"
        Me.lblExcludedDomains.Margin = New Padding(0, 0, 0, 2)
        Me.lblExcludedDomains.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblExcludedDomains.Appearance.Options.UseFont = True
        '
        'lblExcludedDomainsNote
        '
        Me.lblExcludedDomainsNote.Text = "※ECモール・動画サイトなど解析対象から常に除外したいドメインを指定します（サブドメインも含めて除外されます）。"
        Me.lblExcludedDomainsNote.Dock = DockStyle.Fill
        Me.lblExcludedDomainsNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblExcludedDomainsNote.Margin = New Padding(0, 0, 0, 4)
        Me.lblExcludedDomainsNote.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.0!)
        Me.lblExcludedDomainsNote.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblExcludedDomainsNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblExcludedDomainsNote.Appearance.Options.UseFont = True
        Me.lblExcludedDomainsNote.Appearance.Options.UseForeColor = True
        Me.lblExcludedDomainsNote.Appearance.Options.UseTextOptions = True
        '
        'txtExcludedDomains
        '
        Me.txtExcludedDomains.Dock = DockStyle.Fill
        Me.txtExcludedDomains.Margin = New Padding(0, 0, 0, 12)
        Me.txtExcludedDomains.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtExcludedDomains.Properties.WordWrap = False
        Me.txtExcludedDomains.Properties.NullValuePrompt = "例：" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "amazon.co.jp" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "youtube.com"
        Me.txtExcludedDomains.Properties.NullValuePromptShowForEmptyValue = True
        '
        'lblExcludedWords
        '
        Me.lblExcludedWords.Text = "除外共起語（1行に1語）"
        Me.lblExcludedWords.Margin = New Padding(0, 0, 0, 2)
        Me.lblExcludedWords.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblExcludedWords.Appearance.Options.UseFont = True
        '
        'lblExcludedWordsNote
        '
        Me.lblExcludedWordsNote.Text = "※頻出語ランキングから常に除外したい語句を指定します（頻出語タブの右クリック「除外」とも連動します）。"
        Me.lblExcludedWordsNote.Dock = DockStyle.Fill
        Me.lblExcludedWordsNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblExcludedWordsNote.Margin = New Padding(0, 0, 0, 4)
        Me.lblExcludedWordsNote.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.0!)
        Me.lblExcludedWordsNote.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblExcludedWordsNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblExcludedWordsNote.Appearance.Options.UseFont = True
        Me.lblExcludedWordsNote.Appearance.Options.UseForeColor = True
        Me.lblExcludedWordsNote.Appearance.Options.UseTextOptions = True
        '
        'txtExcludedWords
        '
        Me.txtExcludedWords.Dock = DockStyle.Fill
        Me.txtExcludedWords.Margin = New Padding(0, 0, 0, 0)
        Me.txtExcludedWords.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtExcludedWords.Properties.WordWrap = False
        Me.txtExcludedWords.Properties.NullValuePrompt = "例：" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "公式" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "キャンペーン"
        Me.txtExcludedWords.Properties.NullValuePromptShowForEmptyValue = True
        Me.tblExclusions.Controls.Add(Me.lblExcludedDomains, 0, 0)
        Me.tblExclusions.Controls.Add(Me.lblExcludedDomainsNote, 0, 1)
        Me.tblExclusions.Controls.Add(Me.txtExcludedDomains, 0, 2)
        Me.tblExclusions.Controls.Add(Me.lblExcludedWords, 0, 3)
        Me.tblExclusions.Controls.Add(Me.lblExcludedWordsNote, 0, 4)
        Me.tblExclusions.Controls.Add(Me.txtExcludedWords, 0, 5)
        '
        'pnlFooter
        '
        Me.pnlFooter.Dock = DockStyle.Fill
        Me.pnlFooter.AutoSize = True
        Me.pnlFooter.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Me.pnlFooter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlFooter.Margin = New Padding(0)
        Me.pnlFooter.Padding = New Padding(0, 10, 0, 12)
        Me.pnlFooter.Controls.Add(Me.tblFooter)
        '
        'tblFooter
        '
        Me.tblFooter.Dock = DockStyle.Fill
        Me.tblFooter.AutoSize = True
        Me.tblFooter.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Me.tblFooter.BackColor = System.Drawing.Color.Transparent
        Me.tblFooter.ColumnCount = 4
        Me.tblFooter.RowCount = 1
        Me.tblFooter.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.tblFooter.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        Me.tblFooter.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.tblFooter.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.tblFooter.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.tblFooter.Controls.Add(Me.btnResetDefaults, 0, 0)
        Me.tblFooter.Controls.Add(Me.btnOk, 2, 0)
        Me.tblFooter.Controls.Add(Me.btnCancel, 3, 0)
        '
        'btnResetDefaults
        '
        Me.btnResetDefaults.Text = "既定値に戻す"
        Me.btnResetDefaults.Size = New System.Drawing.Size(132, 30)
        Me.btnResetDefaults.Margin = New Padding(0)
        '
        'btnOk
        '
        Me.btnOk.Text = "OK"
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Size = New System.Drawing.Size(98, 30)
        Me.btnOk.Margin = New Padding(0, 0, 8, 0)
        '
        'btnCancel
        '
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Size = New System.Drawing.Size(110, 30)
        Me.btnCancel.Margin = New Padding(0)
        '
        'SettingsDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.CancelButton = Me.btnCancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(560, 480)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "詳細設定"
        Me.Controls.Add(Me.tblRoot)
        CType(Me.tabSettings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboTopCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spnTimeoutSec.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spnMaxConcurrency.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spnRequestIntervalMs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkExcludeSearchQuery.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtExcludedDomains.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtExcludedWords.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tblRoot.ResumeLayout(False)
        Me.tblRoot.PerformLayout()
        Me.tabSettings.ResumeLayout(False)
        Me.pageGeneral.ResumeLayout(False)
        Me.pageExclusions.ResumeLayout(False)
        Me.tblGeneral.ResumeLayout(False)
        Me.tblGeneral.PerformLayout()
        Me.tblExclusions.ResumeLayout(False)
        Me.tblExclusions.PerformLayout()
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlFooter.PerformLayout()
        Me.tblFooter.ResumeLayout(False)
        Me.tblFooter.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
