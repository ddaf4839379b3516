Imports System.Net
Imports System.Text

''' <summary>
''' A web server for tests on 127.0.0.1 with a free port. Each request runs the handler on its own
''' task, so slow answers do not hold up the others; the response is closed after the handler.
''' </summary>
Public NotInheritable Class LocalHttpServer
    Implements IDisposable

    Private ReadOnly _listener As New HttpListener()
    Private ReadOnly _handler As Func(Of HttpListenerContext, Task)
    Public ReadOnly Port As Integer

    Public Sub New(handler As Func(Of HttpListenerContext, Task))
        _handler = handler
        Port = FreePort()
        _listener.Prefixes.Add($"http://127.0.0.1:{Port}/")
        _listener.Start()
        Task.Run(AddressOf AcceptLoopAsync)
    End Sub

    Public Shared Function FreePort() As Integer
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    Public Function Url(path As String) As String
        Return $"http://127.0.0.1:{Port}{path}"
    End Function

    Public Shared Sub Reply(context As HttpListenerContext, status As Integer, contentType As String, body As Byte())
        context.Response.StatusCode = status
        If contentType IsNot Nothing Then context.Response.ContentType = contentType
        context.Response.ContentLength64 = body.Length
        context.Response.OutputStream.Write(body, 0, body.Length)
    End Sub

    Public Shared Sub ReplyHtml(context As HttpListenerContext, html As String)
        Reply(context, 200, "text/html; charset=utf-8", Encoding.UTF8.GetBytes(html))
    End Sub

    Private Async Function AcceptLoopAsync() As Task
        While _listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = Await _listener.GetContextAsync()
            Catch
                Return
            End Try
            Dim ignored = Task.Run(Async Function()
                                       Try
                                           Await _handler(context)
                                           context.Response.Close()
                                       Catch
                                           ' The client gave up or the server was stopped.
                                       End Try
                                   End Function)
        End While
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
    End Sub
End Class
