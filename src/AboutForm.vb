' Builds the about dialog: the constructor sets the window icon, version label and accent image,
' and Load sizes the close button and places the form relative to its owner. Both hyperlinks go
' through one helper that opens the page through the shell, or through xdg-open on Unix.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports SerpHeadingAnalyzer.Services

Public Class AboutForm
    Public Sub New()
        InitializeComponent()

        Dim appIcon As System.Drawing.Icon = AppIconHelper.LoadAppIcon()
        If appIcon IsNot Nothing Then Me.Icon = appIcon

        Dim assemblyVersion = Reflection.Assembly.GetExecutingAssembly().GetName().Version
        If assemblyVersion IsNot Nothing Then
            lblVersion.Text = $"バージョン {assemblyVersion.Major}.{assemblyVersion.Minor}.{assemblyVersion.Build}"
        End If

        picIcon.SvgImage = SvgIconProvider.GetIcon("search", SvgIconProvider.HexAccentBlue)
        picIcon.SvgImageColorizationMode = SvgImageColorizationMode.Default
    End Sub

    Private Sub AboutForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FormLocationHelper.EnsureButtonTextFits(btnClose, Me, 28, 32, 108)
        FormLocationHelper.ApplyChildFormLocation(Me, Me.Owner, 80)
    End Sub

    Private Sub hlLatestVersion_HyperlinkClick(sender As Object, e As HyperlinkClickEventArgs) Handles hlLatestVersion.HyperlinkClick
        OpenUrl("https://weldalia-web.example/freesoft/")
    End Sub

    Private Sub hlOfficialSite_HyperlinkClick(sender As Object, e As HyperlinkClickEventArgs) Handles hlOfficialSite.HyperlinkClick
        OpenUrl("https://weldalia-web.example/")
    End Sub

    Private Sub OpenUrl(url As String)
        Try
            Dim startInfo As New ProcessStartInfo(url) With {
                .UseShellExecute = True
            }
            ' Mono on Linux looks up xdg-open for a URL but never runs it ("file not found"), so it is named there.
            If Environment.OSVersion.Platform = PlatformID.Unix Then startInfo = New ProcessStartInfo("xdg-open", """" & url & """")

            ' The Using releases the returned Process handle at once and does not wait for the
            ' browser.
            Using Process.Start(startInfo)
            End Using
        Catch ex As Exception
            ' Any start failure lands here and shows the URL so it can be opened by hand.
            XtraMessageBox.Show(Me, "既定のWebブラウザを開けませんでした。" & vbCrLf & "URL：" & url, "ブラウザ起動エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
End Class
