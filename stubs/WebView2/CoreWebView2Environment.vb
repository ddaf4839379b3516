' Stand-in for Microsoft's WebView2 control: the browsing is handed to chromium through PuppeteerSharp.
' The environment says which chromium to start, with which switches and which profile folder.
Imports System.IO
Imports System.Text
Imports PuppeteerSharp

Namespace Microsoft.Web.WebView2.Core

    Public NotInheritable Class CoreWebView2Environment
        ' Switches this machine's chromium needs: no GPU, and none of its own traffic to Google's services.
        Private Shared ReadOnly BaseSwitches As String() = {
            "--disable-gpu", "--disable-quic", "--disable-background-networking", "--disable-component-update",
            "--disable-sync", "--no-first-run"}

        Private ReadOnly _browserExecutableFolder As String
        Private ReadOnly _userDataFolder As String

        Private Sub New(browserExecutableFolder As String, userDataFolder As String)
            _browserExecutableFolder = browserExecutableFolder
            _userDataFolder = userDataFolder
        End Sub

        ''' <summary> No options are taken (MainForm passes Nothing). Chromium starts in EnsureCoreWebView2Async. </summary>
        Public Shared Function CreateAsync(browserExecutableFolder As String, userDataFolder As String, options As Object) As Task(Of CoreWebView2Environment)
            Return Task.FromResult(New CoreWebView2Environment(browserExecutableFolder, userDataFolder))
        End Function

        ''' <summary> Starts chromium headless with the user data folder as its profile. </summary>
        Friend Function LaunchBrowserAsync(viewport As Size) As Task(Of IBrowser)
            Dim switches As New List(Of String)(BaseSwitches)
            ' Chromium refuses to start its sandbox as root.
            If Environment.UserName = "root" Then switches.Add("--no-sandbox")
            switches.AddRange(SplitSwitches(Environment.GetEnvironmentVariable("WEBVIEW2_ADDITIONAL_BROWSER_ARGUMENTS")))
            ' ExecutablePath keeps PuppeteerSharp from downloading a browser of its own.
            Return Puppeteer.LaunchAsync(New LaunchOptions With {
                .ExecutablePath = FindChromium(),
                .Headless = True,
                .UserDataDir = _userDataFolder,
                .Args = switches.ToArray(),
                .DefaultViewport = New ViewPortOptions With {.Width = viewport.Width, .Height = viewport.Height}
            })
        End Function

        ' WEBVIEW2_BROWSER_EXECUTABLE_FOLDER first, as the real runtime reads it, then the folder given to
        ' CreateAsync, else the PATH.
        Private Function FindChromium() As String
            Dim folder As String = Environment.GetEnvironmentVariable("WEBVIEW2_BROWSER_EXECUTABLE_FOLDER")
            If String.IsNullOrEmpty(folder) Then folder = _browserExecutableFolder
            Dim folders As String() = If(String.IsNullOrEmpty(folder),
                                         If(Environment.GetEnvironmentVariable("PATH"), "").Split(Path.PathSeparator),
                                         {folder})
            For Each candidate In folders.Where(Function(f) f.Length > 0).Select(Function(f) Path.Combine(f, "chromium"))
                If File.Exists(candidate) Then Return candidate
            Next
            Throw New FileNotFoundException("chromium was not found in " & String.Join(Path.PathSeparator.ToString(), folders) & ".")
        End Function

        ''' <summary>
        ''' Splits the switches like a command line, where double quotes keep spaces in a value. A word that is no
        ''' switch continues the value before it, so "--host-resolver-rules=MAP a.example 127.0.0.1:8443" is one
        ''' switch, as is --host-resolver-rules="MAP a.example 127.0.0.1:8443". A value with spaces is passed on
        ''' quoted, since PuppeteerSharp joins the switches into one command line.
        ''' </summary>
        Private Shared Function SplitSwitches(line As String) As IEnumerable(Of String)
            Dim switches As New List(Of String)()
            Dim word As New StringBuilder()
            Dim quoted = False
            For Each c As Char In If(line, "") & " "
                If c = """"c Then
                    quoted = Not quoted
                ElseIf Char.IsWhiteSpace(c) AndAlso Not quoted Then
                    If word.Length > 0 AndAlso word.Chars(0) <> "-"c AndAlso switches.Count > 0 Then
                        switches(switches.Count - 1) &= " " & word.ToString()
                    ElseIf word.Length > 0 Then
                        switches.Add(word.ToString())
                    End If
                    word.Clear()
                Else
                    word.Append(c)
                End If
            Next
            Return switches.Select(Function(s) If(s.Contains(" ") AndAlso s.Contains("="),
                                                  s.Substring(0, s.IndexOf("="c) + 1) & """" & s.Substring(s.IndexOf("="c) + 1) & """",
                                                  s))
        End Function
    End Class

End Namespace
