' Stand-in for Microsoft's WebView2 control: the browsing is handed to chromium through PuppeteerSharp.
' The settings, event arguments and enumerations that MainForm reads.

Namespace Microsoft.Web.WebView2.Core

    ''' <summary> Kept for MainForm to set; a page shown as a picture has no status bar or context menu. </summary>
    Public Class CoreWebView2Settings
        Public Property IsStatusBarEnabled As Boolean = True
        Public Property AreDefaultContextMenusEnabled As Boolean = True
    End Class

    Public Enum CoreWebView2WebErrorStatus
        Unknown
        Timeout
        ConnectionAborted
        ConnectionReset
        Disconnected
        CannotConnect
        HostNameNotResolved
        OperationCanceled
    End Enum

    Public Enum CoreWebView2ProcessFailedKind
        BrowserProcessExited
    End Enum

    Public Class CoreWebView2SourceChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class CoreWebView2NavigationCompletedEventArgs
        Inherits EventArgs

        Friend Sub New(isSuccess As Boolean, webErrorStatus As CoreWebView2WebErrorStatus)
            Me.IsSuccess = isSuccess
            Me.WebErrorStatus = webErrorStatus
        End Sub

        Public ReadOnly Property IsSuccess As Boolean
        Public ReadOnly Property WebErrorStatus As CoreWebView2WebErrorStatus
    End Class

    Public Class CoreWebView2NewWindowRequestedEventArgs
        Inherits EventArgs

        Friend Sub New(uri As String)
            Me.Uri = uri
        End Sub

        Public ReadOnly Property Uri As String
        ''' <summary> The new window is closed either way: a picture of a page has no second window to show it in. </summary>
        Public Property Handled As Boolean
    End Class

    Public Class CoreWebView2ProcessFailedEventArgs
        Inherits EventArgs

        Friend Sub New(kind As CoreWebView2ProcessFailedKind)
            ProcessFailedKind = kind
        End Sub

        Public ReadOnly Property ProcessFailedKind As CoreWebView2ProcessFailedKind
    End Class

End Namespace
