' Lets the user edit a UserAppSettings object through a dialog. The settings constructor copies
' stored values into the controls, and the caller reads them back with ApplyTo. Both directions
' clamp numbers to the same ranges, so out-of-range stored values are corrected whenever the
' dialog is saved. The two shared parsers turn the multi-line text boxes into lists: they split on
' line breaks, commas and the ideographic comma, skip lines starting with #, and drop
' case-insensitive duplicates while keeping first-seen order.
Imports SerpHeadingAnalyzer.Models
Imports SerpHeadingAnalyzer.Services

Public Class SettingsDialog

    Public Sub New()

        InitializeComponent()
        ConfigureAppearance()
    End Sub

    Public Sub New(currentSettings As UserAppSettings)

        Me.New()
        ' A null argument falls back to a fresh default settings object, and Me.New runs first so
        ' the controls exist before they are filled.
        LoadFromSettings(If(currentSettings, New UserAppSettings()))
    End Sub

    Private Sub SettingsDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ApplyDpiSafeButtonSizing()
        ' Runs at Load time rather than in the constructor, so the Owner set by the caller is
        ' already available for positioning.
        FormLocationHelper.ApplyChildFormLocation(Me, Owner, 80)
    End Sub

    Private Sub ApplyDpiSafeButtonSizing()

        FormLocationHelper.EnsureButtonTextFits(btnResetDefaults, Me, 28, 30, 128)
        FormLocationHelper.EnsureButtonTextFits(btnOk, Me, 28, 30, 96)
        FormLocationHelper.EnsureButtonTextFits(btnCancel, Me, 28, 30, 108)
    End Sub

    Private Sub ConfigureAppearance()

        Dim appIcon = AppIconHelper.LoadAppIcon()
        If appIcon IsNot Nothing Then
            Me.Icon = appIcon
        End If
    End Sub

    Private Sub LoadFromSettings(settings As UserAppSettings)

        ' 解析上限件数はコンボボックスの選択インデックス（0=5件 / 1=10件）で扱う
        Dim index = Math.Max(0, Math.Min(cboTopCount.Properties.Items.Count - 1, settings.LastTopCountIndex))
        ' Clamping keeps a corrupt stored index from throwing: 3 with two items becomes 1, and -1
        ' becomes 0.
        cboTopCount.SelectedIndex = index

        ' Each value is clamped to its spinner's range before assignment; for example, a stored
        ' timeout of 120 becomes 60 and 2 becomes 5.
        spnTimeoutSec.Value = New Decimal(Math.Max(5, Math.Min(60, settings.RequestTimeoutSeconds)))
        spnMaxConcurrency.Value = New Decimal(Math.Max(1, Math.Min(8, settings.MaxConcurrency)))
        spnRequestIntervalMs.Value = New Decimal(Math.Max(0, Math.Min(5000, settings.RequestIntervalMs)))

        chkExcludeSearchQuery.Checked = settings.ExcludeSearchQuery

        Dim domains = If(settings.ExcludedDomains, New List(Of String)())
        ' Writing one entry per line means saving again sends the text back through
        ' ParseExcludedDomains unchanged.
        txtExcludedDomains.Text = String.Join(vbCrLf, domains)

        Dim words = If(settings.CustomExcludedWords, New List(Of String)())
        txtExcludedWords.Text = String.Join(vbCrLf, words)
    End Sub

    Public Sub ApplyTo(target As UserAppSettings)

        If target Is Nothing Then
            Return
        End If

        ' If nothing is selected (-1), index 0 is stored; the upper bound of 1 matches the
        ' two-item list.
        target.LastTopCountIndex = Math.Max(0, Math.Min(1, cboTopCount.SelectedIndex))
        target.RequestTimeoutSeconds = Math.Max(5, Math.Min(60, Convert.ToInt32(spnTimeoutSec.Value)))
        target.MaxConcurrency = Math.Max(1, Math.Min(8, Convert.ToInt32(spnMaxConcurrency.Value)))
        target.RequestIntervalMs = Math.Max(0, Math.Min(5000, Convert.ToInt32(spnRequestIntervalMs.Value)))
        target.ExcludeSearchQuery = chkExcludeSearchQuery.Checked
        ' The text is parsed again here, so pasted URLs, duplicates and # lines are normalized
        ' before they are stored.
        target.ExcludedDomains = ParseExcludedDomains(txtExcludedDomains.Text)
        target.CustomExcludedWords = ParseExcludedWords(txtExcludedWords.Text)
    End Sub

    Private Sub btnResetDefaults_Click(sender As Object, e As EventArgs) Handles btnResetDefaults.Click

        ' This only changes the controls; the settings object stays untouched until ApplyTo is
        ' called.
        cboTopCount.SelectedIndex = 1
        spnTimeoutSec.Value = 15D
        spnMaxConcurrency.Value = 4D
        spnRequestIntervalMs.Value = 0D
        chkExcludeSearchQuery.Checked = False
        txtExcludedDomains.Text = String.Empty
        txtExcludedWords.Text = String.Empty
    End Sub

    Public Shared Function ParseExcludedDomains(rawText As String) As List(Of String)

        Dim resultList As New List(Of String)()
        If String.IsNullOrWhiteSpace(rawText) Then
            Return resultList
        End If

        ' Only the first spelling of a case-insensitive duplicate is kept, and list order follows
        ' the input.
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' 改行・カンマを区切り文字として分解
        Dim entries = rawText _
            .Replace(vbCrLf, vbLf) _
            .Replace(vbCr, vbLf) _
            .Split({ControlChars.Lf, ","c, "、"c}, StringSplitOptions.RemoveEmptyEntries)

        For Each entry In entries

            Dim normalized = NormalizeDomainEntry(entry)
            If normalized.Length = 0 Then
                Continue For
            End If

            If seen.Add(normalized) Then
                resultList.Add(normalized)
            End If
        Next

        Return resultList
    End Function

    Public Shared Function NormalizeDomainEntry(rawEntry As String) As String

        If String.IsNullOrWhiteSpace(rawEntry) Then
            Return String.Empty
        End If

        Dim candidate = rawEntry.Trim().ToLowerInvariant()
        If candidate.StartsWith("#", StringComparison.Ordinal) Then
            Return String.Empty
        End If

        Dim parsedUri As Uri = Nothing
        ' Requiring "://" stops a bare "example.com" from being treated as a URI; if TryCreate
        ' fails, the slash cut in the else branch still applies.
        If candidate.Contains("://") AndAlso Uri.TryCreate(candidate, UriKind.Absolute, parsedUri) Then
            candidate = parsedUri.Host.ToLowerInvariant()
        Else
            Dim slashIndex = candidate.IndexOf("/"c)
            If slashIndex >= 0 Then
                candidate = candidate.Substring(0, slashIndex)
            End If
        End If

        ' Removes stray leading and trailing dots and spaces, so ".example.com." becomes
        ' "example.com".
        candidate = candidate.Trim("."c, " "c)
        If candidate.StartsWith("www.", StringComparison.Ordinal) AndAlso candidate.Length > 4 Then
            candidate = candidate.Substring(4)
        End If

        Return candidate
    End Function

    Public Shared Function ParseExcludedWords(rawText As String) As List(Of String)

        Dim resultList As New List(Of String)()
        If String.IsNullOrWhiteSpace(rawText) Then
            Return resultList
        End If

        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' 改行・カンマを区切り文字として分解
        Dim entries = rawText _
            .Replace(vbCrLf, vbLf) _
            .Replace(vbCr, vbLf) _
            .Split({ControlChars.Lf, ","c, "、"c}, StringSplitOptions.RemoveEmptyEntries)

        For Each entry In entries

            ' Words keep their original case, unlike domains, but "SEO" and "seo" still count as
            ' one entry.
            Dim candidate = entry.Trim()
            If candidate.Length = 0 Then
                Continue For
            End If

            If candidate.StartsWith("#", StringComparison.Ordinal) Then
                ' 先頭が # の行はコメントとして無視
                Continue For
            End If

            If seen.Add(candidate) Then
                resultList.Add(candidate)
            End If
        Next

        Return resultList
    End Function

End Class
