' Stand-in for Google's search pages: answers /search and /url as www.google.co.jp over HTTPS on
' 127.0.0.1 with a self-signed certificate, and serves the local sites in pages/ over plain HTTP so
' the program has sites to analyse. Usage: mono SearchStandIn.exe [httpsPort] [httpPort]
Imports System.Diagnostics
Imports System.Net.Security
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Web

Module Program

    Private _httpPort As Integer
    Private _pagesFolder As String
    Private _certificate As X509Certificate2

    Function Main(args As String()) As Integer
        Dim httpsPort As Integer = 8443
        Dim httpPort As Integer = 8080
        If args.Length > 0 AndAlso Not Integer.TryParse(args(0), httpsPort) OrElse
           args.Length > 1 AndAlso Not Integer.TryParse(args(1), httpPort) Then
            Console.Error.WriteLine("usage: mono SearchStandIn.exe [httpsPort] [httpPort]")
            Return 2
        End If
        _httpPort = httpPort
        _pagesFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "pages")

        Try
            _certificate = CreateCertificate()
            Dim httpsListener As New TcpListener(IPAddress.Loopback, httpsPort)
            Dim httpListener As New TcpListener(IPAddress.Loopback, httpPort)
            httpsListener.Start()
            httpListener.Start()
            StartAcceptLoop(httpsListener, True)
            StartAcceptLoop(httpListener, False)
        Catch ex As Exception
            Console.Error.WriteLine("SearchStandIn could not start: " & ex.Message)
            Return 1
        End Try

        Console.WriteLine($"ready https={httpsPort} http={httpPort}")
        ' Runs until the process is killed; the listener threads are background threads.
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function

    ' Makes a certificate for www.google.co.jp with openssl, exported as PKCS#12 in the legacy
    ' form (3DES, SHA-1 MAC) that Mono's TLS can read, and removes the files once loaded.
    Private Function CreateCertificate() As X509Certificate2
        Dim folder = Path.Combine(Path.GetTempPath(), "searchstandin-" & Guid.NewGuid().ToString("N"))
        Dim password = Guid.NewGuid().ToString("N")
        Directory.CreateDirectory(folder)
        Try
            Dim keyFile = Path.Combine(folder, "key.pem")
            Dim certFile = Path.Combine(folder, "cert.pem")
            Dim pfxFile = Path.Combine(folder, "cert.pfx")
            RunOpenssl($"req -x509 -newkey rsa:2048 -nodes -days 30 -subj /CN=www.google.co.jp " &
                       $"-addext subjectAltName=DNS:www.google.co.jp -keyout ""{keyFile}"" -out ""{certFile}""")
            RunOpenssl($"pkcs12 -export -in ""{certFile}"" -inkey ""{keyFile}"" -out ""{pfxFile}"" -passout pass:{password} " &
                       "-certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1")
            Return New X509Certificate2(pfxFile, password)
        Finally
            Directory.Delete(folder, True)
        End Try
    End Function

    Private Sub RunOpenssl(arguments As String)
        Dim info As New ProcessStartInfo("openssl", arguments) With {
            .UseShellExecute = False,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True
        }
        Using process = System.Diagnostics.Process.Start(info)
            Dim output = process.StandardOutput.ReadToEndAsync()
            Dim errors = process.StandardError.ReadToEnd()
            process.WaitForExit()
            output.Wait()
            If process.ExitCode <> 0 Then
                Throw New InvalidOperationException("openssl " & arguments.Split(" "c)(0) & " failed: " & errors.Trim())
            End If
        End Using
    End Sub

    Private Sub StartAcceptLoop(listener As TcpListener, secure As Boolean)
        Dim acceptor As New Thread(
            Sub()
                Do
                    Dim client As TcpClient
                    Try
                        client = listener.AcceptTcpClient()
                    Catch ex As SocketException
                        Return
                    End Try
                    Dim worker As New Thread(Sub() Serve(client, secure)) With {.IsBackground = True}
                    worker.Start()
                Loop
            End Sub) With {.IsBackground = True}
        acceptor.Start()
    End Sub

    ' One request per connection (Connection: close).
    Private Sub Serve(client As TcpClient, secure As Boolean)
        Try
            Using client
                client.ReceiveTimeout = 15000
                client.SendTimeout = 15000
                Dim stream As Stream = client.GetStream()
                If secure Then
                    Dim ssl As New SslStream(stream, False)
                    ' Only TLS 1.2 is offered here, with a self-signed certificate that no client
                    ' trusts unless it skips validation; Google's own servers also negotiate TLS
                    ' 1.3 and present a publicly trusted certificate chain.
                    ssl.AuthenticateAsServer(_certificate, False, SslProtocols.Tls12, False)
                    stream = ssl
                End If
                Using stream
                    ' Only the request line is used: headers such as Host, cookies or
                    ' Accept-Language are read past and ignored, so every client gets the same
                    ' answer, unlike the real service.
                    Dim requestLine = ReadRequestLine(stream)
                    If requestLine Is Nothing Then Return
                    Dim parts = requestLine.Split(" "c)
                    Dim method = parts(0).ToUpperInvariant()
                    Dim reply As Reply
                    If parts.Length < 2 OrElse (method <> "GET" AndAlso method <> "HEAD") Then
                        reply = Reply.Text("405 Method Not Allowed", "GET only")
                    ElseIf secure Then
                        reply = AnswerSearchHost(parts(1))
                    Else
                        reply = AnswerPagesHost(parts(1))
                    End If
                    reply.WriteTo(stream, method = "HEAD")
                End Using
            End Using
        Catch ex As Exception
            ' A client that leaves early or refuses the certificate only ends its own connection.
        End Try
    End Sub

    ' Reads the request head up to the blank line and returns its first line.
    Private Function ReadRequestLine(stream As Stream) As String
        Dim head As New MemoryStream()
        Dim matched = 0
        Dim ending = New Byte() {13, 10, 13, 10}
        Do While matched < 4
            Dim value = stream.ReadByte()
            If value < 0 OrElse head.Length > 65536 Then Return Nothing
            head.WriteByte(CByte(value))
            matched = If(value = ending(matched), matched + 1, If(value = 13, 1, 0))
        Loop
        Dim text = Encoding.UTF8.GetString(head.ToArray())
        Return text.Substring(0, text.IndexOf(ControlChars.CrLf, StringComparison.Ordinal))
    End Function

    Private Function AnswerSearchHost(target As String) As Reply
        Dim queryStart = target.IndexOf("?"c)
        Dim pathPart = If(queryStart < 0, target, target.Substring(0, queryStart))
        Dim query = HttpUtility.ParseQueryString(If(queryStart < 0, String.Empty, target.Substring(queryStart + 1)), Encoding.UTF8)
        Select Case pathPart
            Case "/search"
                ' Only q is read; other search parameters such as paging or language are ignored,
                ' and all matching local pages come back on a single results page.
                Dim q = If(query("q"), String.Empty)
                Dim matches = SearchResultsPage.FindPages(_pagesFolder, q)
                Return Reply.Html(SearchResultsPage.Build(q, matches, _httpPort))
            Case "/url"
                Dim destination = If(query("q"), query("url"))
                If String.IsNullOrEmpty(destination) Then Return Reply.Text("400 Bad Request", "missing q or url")
                Return New Reply With {.Status = "302 Found", .Location = destination,
                                       .ContentType = "text/plain; charset=utf-8", .Body = New Byte() {}}
            Case Else
                Return Reply.Text("404 Not Found", "not found")
        End Select
    End Function

    ' Serves the files of pages/ by name; "/" lists them.
    Private Function AnswerPagesHost(target As String) As Reply
        Dim queryStart = target.IndexOf("?"c)
        Dim name = Uri.UnescapeDataString(If(queryStart < 0, target, target.Substring(0, queryStart))).TrimStart("/"c)
        If name.Length = 0 Then Return Reply.Html(SearchResultsPage.BuildIndex(_pagesFolder))
        Dim fullPath = Path.Combine(_pagesFolder, name)
        If name.IndexOfAny(New Char() {"/"c, "\"c}) >= 0 OrElse name.StartsWith(".", StringComparison.Ordinal) OrElse
           Not File.Exists(fullPath) Then
            Return Reply.Text("404 Not Found", "not found")
        End If
        Dim contentType As String
        Select Case Path.GetExtension(name).ToLowerInvariant()
            Case ".html", ".htm" : contentType = "text/html; charset=utf-8"
            Case ".svg" : contentType = "image/svg+xml; charset=utf-8"
            Case Else : contentType = "application/octet-stream"
        End Select
        Return New Reply With {.Status = "200 OK", .ContentType = contentType, .Body = File.ReadAllBytes(fullPath)}
    End Function

    Private Class Reply
        Public Status As String
        Public ContentType As String
        Public Location As String
        Public Body As Byte()

        Public Shared Function Html(page As String) As Reply
            Return New Reply With {.Status = "200 OK", .ContentType = "text/html; charset=utf-8", .Body = Encoding.UTF8.GetBytes(page)}
        End Function

        Public Shared Function Text(status As String, message As String) As Reply
            Return New Reply With {.Status = status, .ContentType = "text/plain; charset=utf-8", .Body = Encoding.UTF8.GetBytes(message)}
        End Function

        Public Sub WriteTo(stream As Stream, headOnly As Boolean)
            Dim head As New StringBuilder()
            head.Append("HTTP/1.1 ").Append(Status).Append(ControlChars.CrLf)
            head.Append("Content-Type: ").Append(ContentType).Append(ControlChars.CrLf)
            head.Append("Content-Length: ").Append(Body.Length).Append(ControlChars.CrLf)
            If Location IsNot Nothing Then head.Append("Location: ").Append(Location).Append(ControlChars.CrLf)
            head.Append("Cache-Control: no-store").Append(ControlChars.CrLf)
            head.Append("Connection: close").Append(ControlChars.CrLf).Append(ControlChars.CrLf)
            Dim headBytes = Encoding.UTF8.GetBytes(head.ToString())
            stream.Write(headBytes, 0, headBytes.Length)
            If Not headOnly Then stream.Write(Body, 0, Body.Length)
            stream.Flush()
        End Sub
    End Class

End Module
