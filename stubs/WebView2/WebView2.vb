' Stand-in for Microsoft's WebView2 control: the browsing is handed to chromium through PuppeteerSharp.
' The control shows the current page as a picture: a screenshot taken after each load.
Imports Microsoft.Web.WebView2.Core

Namespace Microsoft.Web.WebView2.WinForms

    Public Class WebView2
        Inherits Control

        Private _picture As Image
        ' A new screenshot once the size has settled.
        Private ReadOnly _resizeTimer As New System.Windows.Forms.Timer With {.Interval = 300}

        Public Sub New()
            DoubleBuffered = True
            BackColor = Color.White
            AddHandler _resizeTimer.Tick, Sub(sender, e)
                                              _resizeTimer.Stop()
                                              CoreWebView2?.RefreshPicture()
                                          End Sub
        End Sub

        ''' <summary> Nothing until EnsureCoreWebView2Async has completed. </summary>
        Public ReadOnly Property CoreWebView2 As CoreWebView2

        ''' <summary> Starts chromium; throws when it can't be started. </summary>
        Public Async Function EnsureCoreWebView2Async(environment As CoreWebView2Environment) As Task
            If CoreWebView2 IsNot Nothing Then Return
            Dim viewport As New Size(Math.Max(1, ClientSize.Width), Math.Max(1, ClientSize.Height))
            Dim browser = Await environment.LaunchBrowserAsync(viewport)
            Try
                ' Chromium starts with one blank tab: that one is shown.
                _CoreWebView2 = New CoreWebView2(Me, browser, (Await browser.PagesAsync()).First(), viewport)
            Catch
                browser.Process.Kill()
                Throw
            End Try
            ' Closed while chromium was starting: it goes too.
            If IsDisposed Then _CoreWebView2.Close()
        End Function

        Friend Sub ShowPicture(picture As Image)
            _picture?.Dispose()
            _picture = picture
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _picture IsNot Nothing Then e.Graphics.DrawImage(_picture, 0, 0, _picture.Width, _picture.Height)
        End Sub

        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)
            If CoreWebView2 IsNot Nothing Then
                _resizeTimer.Stop()
                _resizeTimer.Start()
            End If
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                _resizeTimer.Dispose()
                CoreWebView2?.Close()
                _picture?.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
