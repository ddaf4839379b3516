' Shows one analysed search-result page in a dialog: header labels, a metrics summary, the meta
' description or error detail, and a heading tree, with buttons to open or copy the URL and to
' copy the headings as Markdown. The page-taking constructor chains to the parameterless one,
' which sets up the icons, the bold font and the tree columns first, so BindPageDetail always
' fills an already configured tree. BuildSingleSiteTreeNodes turns the flat heading list into
' NodeId/ParentId rows, which the TreeList nests through its key and parent fields. The bold font
' made at construction is shared by the cell-style handler and released in OnFormClosed.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports System.Drawing
Imports System.Windows.Forms
Imports SerpHeadingAnalyzer.Models
Imports SerpHeadingAnalyzer.Services

''' <summary>
''' 単一サイトの解析詳細を表示するダイアログ。
''' </summary>
Public Class SiteHeadingDetailDialog

    ''' <summary>
    ''' Set only by the page-taking constructor; if the parameterless constructor is used alone it
    ''' stays Nothing, which is why each click handler checks it.
    ''' </summary>
    Private ReadOnly _page As SerpPageResult

    ''' <summary>
    ''' H1・H2 強調用の太字フォント。フォーム存続期間中は保持し、
    ''' フォームを閉じる時に解放する。
    ''' </summary>
    Private _boldFont As Font

    Public Sub New()
        InitializeComponent()
        ConfigureAppearance()
        ConfigureTree()
    End Sub

    Public Sub New(page As SerpPageResult)
        Me.New()
        ' A null argument becomes an empty SerpPageResult, so BindPageDetail can read members
        ' without checking the object itself.
        _page = If(page, New SerpPageResult())
        BindPageDetail()
    End Sub

    Private Sub SiteHeadingDetailDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ApplyDpiSafeButtonSizing()
        ' Owner is known only once the form is being shown, so placement waits until Load rather
        ' than running in the constructor.
        FormLocationHelper.ApplyChildFormLocation(Me, Owner, 80)
    End Sub

    ''' <summary>
    ''' ボタンは親（自身）のDPIを継承するため、親フォームのDPIコンテキストで付与された
    ''' Font.Size / ClientSize を基準にテキストが収まるよう幅を補正する。
    ''' </summary>
    Private Sub ApplyDpiSafeButtonSizing()
        FormLocationHelper.EnsureButtonTextFits(btnOpenBrowser, Me, 28, 28, 140)
        FormLocationHelper.EnsureButtonTextFits(btnCopyUrl, Me, 28, 28, 120)
        FormLocationHelper.EnsureButtonTextFits(btnCopyMarkdown, Me, 28, 30, 210)
        FormLocationHelper.EnsureButtonTextFits(btnClose, Me, 28, 30, 100)
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        txtUrl.SelectionLength = 0 ' 選択状態を解除
        btnClose.Focus() ' 閉じるボタンに初期フォーカス
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Cleared after disposal so a second close does not dispose it twice; any later cell
        ' styling would then receive Nothing as its font.
        If _boldFont IsNot Nothing Then
            _boldFont.Dispose()
            _boldFont = Nothing
        End If
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' アプリアイコンとフォント、SVGボタンアイコンを設定する
    ''' </summary>
    Private Sub ConfigureAppearance()
        Dim appIcon = AppIconHelper.LoadAppIcon()
        If appIcon IsNot Nothing Then Icon = appIcon
        ' One font owned by the form is reused for every H1 and H2 cell instead of creating a font
        ' on each style event.
        _boldFont = New Font("Yu Gothic UI", 9.0F, FontStyle.Bold)
        SetButtonIcon(btnOpenBrowser, "external", SvgIconProvider.HexAccentBlue)
        SetButtonIcon(btnCopyUrl, "link", SvgIconProvider.HexStandard)
        SetButtonIcon(btnCopyMarkdown, "markdown", SvgIconProvider.HexAccentBlue)
    End Sub

    ''' <summary>
    ''' SVGコンテンツ色を直接指定してボタンに適用する
    ''' </summary>
    Private Shared Sub SetButtonIcon(btn As SimpleButton, iconKey As String, colorHex As String, Optional sizePx As Integer = 15)
        btn.ImageOptions.SvgImage = SvgIconProvider.GetIcon(iconKey, colorHex)
        btn.ImageOptions.SvgImageSize = New Size(sizePx, sizePx)
        btn.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.Default
        btn.ImageOptions.ImageToTextAlignment = ImageAlignToText.LeftCenter
        btn.ImageOptions.ImageToTextIndent = 5
    End Sub

    ''' <summary>
    ''' 階層構造を表現する TreeList の列構成を行う
    ''' </summary>
    Private Sub ConfigureTree()
        ' BeginUpdate and EndUpdate wrap the whole setup in Try/Finally, so the tree updates once
        ' and EndUpdate still runs if a setting throws.
        treeSiteHeadings.BeginUpdate()
        Try
            treeSiteHeadings.Columns.Clear()
            treeSiteHeadings.RowHeight = -1         ' 見出しテキストの折り返し内容に応じて行高さを自動適応
            ' These field names must match HeadingTreeNode properties; RootValue 0 makes rows with
            ' ParentId 0 top-level, matching the 0 that BuildSingleSiteTreeNodes gives H1 rows and
            ' headings with no earlier parent.
            treeSiteHeadings.KeyFieldName = "NodeId"
            treeSiteHeadings.ParentFieldName = "ParentId"
            treeSiteHeadings.RootValue = 0
            treeSiteHeadings.OptionsBehavior.Editable = False
            treeSiteHeadings.OptionsBehavior.ReadOnly = True
            treeSiteHeadings.OptionsView.ShowIndicator = False
            treeSiteHeadings.OptionsView.AutoWidth = True
            treeSiteHeadings.OptionsView.EnableAppearanceEvenRow = True

            ' タグ列
            Dim tagColumn = treeSiteHeadings.Columns.Add()
            tagColumn.FieldName = "TagLabel"
            tagColumn.Caption = "タグ"
            tagColumn.Width = 76
            tagColumn.MinWidth = 60
            tagColumn.VisibleIndex = 0

            ' 見出しテキスト列
            Dim headingColumn = treeSiteHeadings.Columns.Add()
            headingColumn.FieldName = "HeadingText"
            headingColumn.Caption = "見出しテキスト"
            headingColumn.Width = 520
            headingColumn.VisibleIndex = 1

            ' 文字数列
            Dim charCountColumn = treeSiteHeadings.Columns.Add()
            charCountColumn.FieldName = "CharCount"
            charCountColumn.Caption = "文字数"
            charCountColumn.Width = 74
            charCountColumn.MinWidth = 64
            charCountColumn.VisibleIndex = 2
            charCountColumn.Format.FormatType = FormatType.Numeric
            ' "n0" groups thousands with no decimals, so 1234 shows as 1,234.
            charCountColumn.Format.FormatString = "n0"
            charCountColumn.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
            charCountColumn.AppearanceCell.Options.UseTextOptions = True
        Finally
            treeSiteHeadings.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' 解析ページの情報と見出し構成を画面にバインドする
    ''' </summary>
    Private Sub BindPageDetail()
        Text = $"サイト解析詳細 - {_page.Rank}位 {_page.Domain}"
        ' A blank Domain or StatusText shows as "-" here, while the window title at 140 uses
        ' Domain unchanged.
        lblHeaderMeta.Text = $"{_page.Rank}位  ｜  {If(String.IsNullOrWhiteSpace(_page.Domain), "-", _page.Domain)}  ｜  状態：{If(String.IsNullOrWhiteSpace(_page.StatusText), "-", _page.StatusText)}"
        lblHeaderTitle.Text = If(String.IsNullOrWhiteSpace(_page.DisplayTitle), "（タイトルなし）", _page.DisplayTitle)

        txtUrl.Text = If(_page.Url, String.Empty)
        btnOpenBrowser.Enabled = Not String.IsNullOrWhiteSpace(_page.Url)
        btnCopyUrl.Enabled = Not String.IsNullOrWhiteSpace(_page.Url)

        ' Only the body count uses N0 thousands grouping; the title, description, image and
        ' heading counts are printed as plain integers.
        lblMetricsSummary.Text =
            $"<color=#475569>本文文字数:</color> <b>{_page.BodyCharCount:N0}文字</b>  " &
            $"<color=#CBD5E1>｜</color>  " &
            $"<color=#475569>タイトル:</color> <b>{_page.TitleCharCount}文字</b>  " &
            $"<color=#CBD5E1>｜</color>  " &
            $"<color=#475569>説明:</color> <b>{_page.DescriptionCharCount}文字</b>  " &
            $"<color=#CBD5E1>｜</color>  " &
            $"<color=#475569>画像:</color> <b>{_page.ImageCount}枚</b>  " &
            $"<color=#CBD5E1>｜</color>  " &
            $"<color=#475569>見出し:</color> <b>H1({_page.H1Count}) / H2({_page.H2Count}) / H3({_page.H3Count})</b>"

        ' On failure the caption switches to error wording and the box shows ErrorMessage, falling
        ' back to StatusText when the message is blank.
        If _page.IsSuccess Then
            lblMetaDescCaption.Text = $"メタディスクリプション（{_page.DescriptionCharCount}文字）"
            txtMetaDescription.Text = If(String.IsNullOrWhiteSpace(_page.MetaDescription), "（メタディスクリプション未設定）", _page.MetaDescription)
        Else
            lblMetaDescCaption.Text = "取得エラー・スキップ詳細"
            txtMetaDescription.Text = If(String.IsNullOrWhiteSpace(_page.ErrorMessage), _page.StatusText, _page.ErrorMessage)
        End If

        ' For a failed page this list is empty, yet the header below still shows the page's
        ' TotalHeadingCount.
        Dim treeNodes = BuildSingleSiteTreeNodes(_page)
        lblHeadingsHeader.Text = $"見出し構成（H1〜H3：合計 {_page.TotalHeadingCount}件）"
        treeSiteHeadings.DataSource = treeNodes
        treeSiteHeadings.RefreshDataSource()
        ' Every level is expanded so the whole outline is visible without clicking.
        treeSiteHeadings.ExpandAll()

        ' Markdown copy is offered only for a successful page that has at least one heading.
        btnCopyMarkdown.Enabled = _page.IsSuccess AndAlso _page.Headings.Count > 0
    End Sub

    ''' <summary>
    ''' 見出し一覧をTreeList用の階層構造（TreeListNode向け）に変換する
    ''' </summary>
    Private Shared Function BuildSingleSiteTreeNodes(page As SerpPageResult) As List(Of HeadingTreeNode)
        Dim nodes As New List(Of HeadingTreeNode)
        If page Is Nothing OrElse Not page.IsSuccess OrElse page.Headings Is Nothing Then Return nodes

        ' IDs start at 1 because 0 is the root value; h1Id and h2Id hold the most recent H1 and H2
        ' node IDs, or 0 if none has appeared yet.
        Dim nextId As Integer = 1, h1Id As Integer = 0, h2Id As Integer = 0

        For Each h In page.Headings
            Dim nodeId As Integer = nextId
            nextId += 1

            Dim parentId As Integer
            ' Example: H1, H2, H3, H3, H2 get IDs 1 to 5 with parents 0, 1, 2, 2, 1. An H1 also
            ' resets h2Id to itself, so an H3 directly after an H1 nests under that H1. Any level
            ' other than 1 or 2 takes the Else branch, and one appearing before any H1 or H2 gets
            ' parent 0 and becomes a root.
            Select Case h.Level
                Case 1
                    parentId = 0
                    h1Id = nodeId
                    h2Id = nodeId
                Case 2
                    parentId = h1Id
                    h2Id = nodeId
                Case Else
                    parentId = If(h2Id <> 0, h2Id, h1Id)
            End Select

            nodes.Add(New HeadingTreeNode With {
                .NodeId = nodeId,
                .ParentId = parentId,
                .Rank = page.Rank,
                .TagLabel = h.TagName,
                .HeadingText = h.Text,
                .CharCount = h.CharCount,
                .Domain = page.Domain,
                .Url = page.Url
            })
        Next
        Return nodes
    End Function

    Private Sub treeSiteHeadings_NodeCellStyle(sender As Object, e As GetCustomNodeCellStyleEventArgs) Handles treeSiteHeadings.NodeCellStyle
        ' Styling is chosen by the row's TagLabel text, not its level: H1 and H2 are bold in
        ' different colours, H3 only changes colour, and any other label keeps the default
        ' appearance.
        Dim tagLabel As String = TryCast(e.Node.GetValue("TagLabel"), String)
        If Not String.IsNullOrEmpty(tagLabel) Then
            If tagLabel = "H1" Then
                e.Appearance.Font = _boldFont
                e.Appearance.ForeColor = Color.FromArgb(59, 110, 165)
            ElseIf tagLabel = "H2" Then
                e.Appearance.Font = _boldFont
                e.Appearance.ForeColor = Color.FromArgb(15, 23, 42)
            ElseIf tagLabel = "H3" Then
                e.Appearance.ForeColor = Color.FromArgb(71, 85, 105)
            End If
        End If
    End Sub

    Private Sub btnOpenBrowser_Click(sender As Object, e As EventArgs) Handles btnOpenBrowser.Click
        ' Only absolute http or https URLs are launched; anything else returns silently without a
        ' message.
        If _page Is Nothing OrElse String.IsNullOrWhiteSpace(_page.Url) Then Return
        Dim parsedUri As Uri = Nothing
        If Not Uri.TryCreate(_page.Url, UriKind.Absolute, parsedUri) OrElse
           (parsedUri.Scheme <> Uri.UriSchemeHttp AndAlso parsedUri.Scheme <> Uri.UriSchemeHttps) Then Return
        Try
            Dim startInfo As New ProcessStartInfo(_page.Url) With {.UseShellExecute = True}
            ' Mono on Linux looks up xdg-open for a URL but never runs it ("file not found"), so it is named there.
            If Environment.OSVersion.Platform = PlatformID.Unix Then startInfo = New ProcessStartInfo("xdg-open", """" & _page.Url & """")
            ' Using disposes the returned Process object; if Process.Start returns Nothing, Using
            ' skips disposal and no error is raised.
            Using Process.Start(startInfo)
            End Using
        Catch ex As Exception
            ' Any launch failure is reported as a warning that includes the URL and the exception
            ' message, and the dialog stays open.
            XtraMessageBox.Show(Me, "既定のWebブラウザを開けませんでした。" & vbCrLf & "URL：" & _page.Url & vbCrLf & "詳細：" & ex.Message, "ブラウザ起動エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub btnCopyUrl_Click(sender As Object, e As EventArgs) Handles btnCopyUrl.Click
        If _page Is Nothing OrElse String.IsNullOrWhiteSpace(_page.Url) Then Return

        Try
            ' The URL was already checked as non-blank above, so SetText never receives an empty
            ' string here; clipboard errors fall through to the message box.
            Clipboard.SetText(_page.Url)
            lblCopyFeedback.Text = "URLをクリップボードへコピーしました。"
        Catch ex As Exception
            XtraMessageBox.Show(Me, ErrorMessageHelper.BuildClipboardErrorMessage("コピー", ex), "コピーエラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub btnCopyMarkdown_Click(sender As Object, e As EventArgs) Handles btnCopyMarkdown.Click
        If _page Is Nothing Then Return

        Dim markdown = ExportService.BuildSingleSiteHeadingsMarkdown(_page)
        ' Blank Markdown is skipped, so nothing is copied and no feedback text is shown.
        If String.IsNullOrWhiteSpace(markdown) Then Return

        Try
            Clipboard.SetText(markdown)
            lblCopyFeedback.Text = "見出し構成をMarkdown形式でコピーしました。"
        Catch ex As Exception
            XtraMessageBox.Show(Me, ErrorMessageHelper.BuildClipboardErrorMessage("コピー", ex), "コピーエラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
End Class
