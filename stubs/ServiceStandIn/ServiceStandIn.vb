' Stand-in for the network services the program talks to: the status/exception log,
' licence and message web service (HTTP), and the SMTP server that receives lap mails.
' The licence side always refuses: /license answers 1 (wrong pass code), never anything else.
' Usage: ServiceStandIn.exe [--http-port 18080] [--smtp-port 18025] [--messages FILE] [--mail-dir DIR]
' Listens on 127.0.0.1 only. Tests can use Services.Start(...) and .Stop() in-process.

Module Program
    Sub Main(args As String())
        Dim o As New Dictionary(Of String, String) From {
            {"--http-port", "18080"}, {"--smtp-port", "18025"}, {"--messages", "messages.txt"}, {"--mail-dir", "mails"}}
        If args.Length Mod 2 = 1 OrElse Enumerable.Range(0, args.Length \ 2).Any(Function(i) Not o.ContainsKey(args(2 * i))) Then
            Console.Error.WriteLine("usage: ServiceStandIn.exe [--http-port N] [--smtp-port N] [--messages FILE] [--mail-dir DIR]")
            Environment.Exit(2)
        End If
        For i = 0 To args.Length - 2 Step 2
            o(args(i)) = args(i + 1)
        Next
        Services.Start(CInt(o("--http-port")), CInt(o("--smtp-port")), o("--messages"), o("--mail-dir"))
        Console.WriteLine("ServiceStandIn: http 127.0.0.1:{0}, smtp 127.0.0.1:{1}", o("--http-port"), o("--smtp-port"))
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module

Public Class Services
    Private http As HttpListener
    Private smtp As TcpListener
    Private messagesFile As String
    Private mailDir As String
    Private Shared mailCount As Integer

    Public Shared Function Start(httpPort As Integer, smtpPort As Integer, messagesFile As String, mailDir As String) As Services
        Dim s As New Services With {.messagesFile = messagesFile, .mailDir = mailDir}
        Try
            s.http = New HttpListener()
            s.http.Prefixes.Add("http://127.0.0.1:" & httpPort & "/")
            s.http.Start()
            s.smtp = New TcpListener(IPAddress.Loopback, smtpPort)
            s.smtp.Start()
        Catch
            s.Stop() ' e.g. port in use: free what was taken
            Throw
        End Try
        Run(AddressOf s.HttpLoop, Nothing)
        Run(AddressOf s.SmtpLoop, Nothing)
        Return s
    End Function

    Public Sub [Stop]()
        Try : http.Close() : Catch : End Try
        Try : smtp.Stop() : Catch : End Try
    End Sub

    Private Shared Sub Run(work As ParameterizedThreadStart, arg As Object)
        Dim t As New Thread(work) With {.IsBackground = True}
        t.Start(arg)
    End Sub

    ' ---- HTTP ----
    Private Sub HttpLoop(unused As Object)
        Try
            Do
                Dim ctx = http.GetContext()
                Try : Answer(ctx) : Catch ex As Exception : Console.WriteLine("HTTP error: " & ex.Message) : End Try
            Loop
        Catch ' listener closed
        End Try
    End Sub

    Private Sub Answer(ctx As HttpListenerContext)
        Dim f = ReadForm(ctx.Request)
        Dim reply As String = Nothing
        Select Case ctx.Request.Url.AbsolutePath.ToLowerInvariant()
            Case "/status" : Log("STATUS", f, "app", "host", "sid", "status", "message") : reply = "OK"
            Case "/exception" : Log("EXCEPTION", f, "app", "host", "sid", "where", "message") : reply = "OK"
            Case "/license" : Log("LICENSE", f, "app", "sid", "passcode") : reply = "1"
            Case "/message" : Log("MESSAGE", f, "app", "culture", "no") : reply = MessageLine(f("no"))
        End Select
        Dim res = ctx.Response
        If reply Is Nothing Then res.StatusCode = 404 : reply = "Not found"
        Dim b = Encoding.UTF8.GetBytes(reply)
        res.ContentType = "text/plain; charset=utf-8"
        res.ContentLength64 = b.Length
        res.OutputStream.Write(b, 0, b.Length)
        res.Close()
    End Sub

    Private Shared Function ReadForm(req As HttpListenerRequest) As NameValueCollection
        Dim f As New NameValueCollection()
        Dim text = New StreamReader(req.InputStream, Encoding.UTF8).ReadToEnd() & "&" & req.Url.Query.TrimStart("?"c)
        For Each pair In text.Split("&"c)
            Dim kv = pair.Split(New Char() {"="c}, 2)
            If kv(0) <> "" Then f(Decode(kv(0))) = If(kv.Length > 1, Decode(kv(1)), "")
        Next
        Return f
    End Function

    Private Shared Function Decode(s As String) As String
        Return Uri.UnescapeDataString(s.Replace("+", " "))
    End Function

    Private Shared Sub Log(kind As String, f As NameValueCollection, ParamArray keys() As String)
        Console.WriteLine(kind & " " & String.Join(" ", keys.Select(Function(k) f(k))))
    End Sub

    Private Function MessageLine(no As String) As String
        Dim n As Integer
        If Not File.Exists(messagesFile) OrElse Not Integer.TryParse(no, n) OrElse n < 0 Then Return ""
        Dim lines = File.ReadAllLines(messagesFile, Encoding.UTF8).Where(Function(l) l.Trim() <> "").ToArray()
        Return If(n < lines.Length, lines(n), "")
    End Function

    ' ---- SMTP ----
    Private Sub SmtpLoop(unused As Object)
        Try
            Do
                Run(AddressOf Converse, smtp.AcceptTcpClient())
            Loop
        Catch ' listener stopped
        End Try
    End Sub

    Private Sub Converse(client As Object)
        Try
            Using c As TcpClient = client
                Dim r As New StreamReader(c.GetStream(), Encoding.UTF8)
                Dim w As New StreamWriter(c.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
                w.WriteLine("220 localhost ready")
                Do
                    Dim line = r.ReadLine()
                    If line Is Nothing Then Exit Do
                    Select Case line.Split(" "c)(0).ToUpperInvariant()
                        Case "HELO", "EHLO" : w.WriteLine("250 localhost")
                        Case "MAIL", "RCPT", "RSET", "NOOP" : w.WriteLine("250 OK")
                        ' DATA is taken even with no MAIL or RCPT before it, and their addresses
                        ' are never kept, so a stored mail holds only the message text; the SMTP
                        ' standard has a server answer 503 to DATA sent out of that order.
                        Case "DATA"
                            w.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                            StoreMail(ReadData(r))
                            w.WriteLine("250 OK")
                        Case "QUIT" : w.WriteLine("221 Bye") : Exit Do
                        Case Else : w.WriteLine("500 Unknown command")
                    End Select
                Loop
            End Using
        Catch ex As Exception
            If Not Environment.HasShutdownStarted Then Console.WriteLine("SMTP error: " & ex.Message)
        End Try
    End Sub

    Private Shared Function ReadData(r As StreamReader) As String
        Dim sb As New StringBuilder()
        Do
            Dim line = r.ReadLine()
            If line Is Nothing OrElse line = "." Then Exit Do
            If line.StartsWith("..") Then line = line.Substring(1)
            sb.Append(line).Append(vbCrLf)
        Loop
        Return sb.ToString()
    End Function

    Private Sub StoreMail(text As String)
        Directory.CreateDirectory(mailDir)
        Dim name As String
        Do
            name = Path.Combine(mailDir, String.Format("mail-{0:yyyyMMdd-HHmmss}-{1}.eml", DateTime.Now, Interlocked.Increment(mailCount)))
        Loop While File.Exists(name)
        File.WriteAllText(name, text, New UTF8Encoding(False))
        Console.WriteLine("MAIL stored " & name & Environment.NewLine & text)
    End Sub
End Class
