''' <summary>
''' The local HTTP server the tests send the programs to (it answers for any host, so it serves as
''' their proxy too), and the ways the tests start the programs.
''' </summary>
Public Module Helpers
    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Helpers).Assembly.Location), "..", ".."))
    Public ReadOnly Port As Integer = FreePort()
    Public ReadOnly Base As String = "http://127.0.0.1:" & Port & "/"
    Private ReadOnly server As HttpListener = Serve()

    Private Function FreePort() As Integer
        Dim l As New Sockets.TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Private Function Serve() As HttpListener
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://*:" & Port & "/")
        listener.Start()
        Dim t As New Thread(Sub()
                                Do
                                    ThreadPool.QueueUserWorkItem(AddressOf Answer, listener.GetContext())
                                Loop
                            End Sub) With {.IsBackground = True}
        t.Start()
        ' The dialogs' fixed 7net pages come from here too, as through http_proxy.
        WebRequest.DefaultWebProxy = New WebProxy(Base, True)
        Return listener
    End Function

    Private Sub Answer(state As Object)
        Dim context As HttpListenerContext = CType(state, HttpListenerContext)
        Dim req As HttpListenerRequest = context.Request
        Dim res As HttpListenerResponse = context.Response
        Dim body As String = "<html><head><title>page</title></head><body>" & req.Url.AbsolutePath & "</body></html>"
        Select Case req.Url.AbsolutePath
            Case "/slow"
                Thread.Sleep(3000)
            Case "/404"
                res.StatusCode = 404
            Case "/echo"
                body = String.Format("Cookie={0}" & vbLf & "UA={1}" & vbLf & "Url={2}", req.Headers("Cookie"), req.UserAgent, req.Url)
            Case "/setcookie"
                res.AppendHeader("Set-Cookie", "id=42; path=/")
            Case "/adult"
                res.AppendHeader("Set-Cookie", "agree=1")
                body = "<html><head><title>adult</title></head><body><a href=""javascript:adultAgree()"">OK</a></body></html>"
            Case "/login"
                res.AppendHeader("Set-Cookie", "login=1")
                body = "<html><head><title>ログイン</title></head><body><a href=""javascript:adultAgree()"">OK</a></body></html>"
            Case "/"
                res.AppendHeader("Set-Cookie", "top=1")
                body = "<html><head><title>セブンネットショッピング top</title></head><body></body></html>"
            Case "/dvd/adult/"
                res.AppendHeader("Set-Cookie", "cat=1")
        End Select
        Dim data As Byte() = Text.Encoding.UTF8.GetBytes(body)
        res.ContentType = "text/html; charset=utf-8"
        Try
            res.OutputStream.Write(data, 0, data.Length)
            res.Close()
        Catch ex As IOException
            ' The client gave up waiting (a timeout or a stop).
        End Try
    End Sub

    ''' <summary>
    ''' A new empty folder.
    ''' </summary>
    Public Function NewDir() As String
        NewDir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(NewDir)
    End Function

    ''' <summary>
    ''' Starts a program through the start script.
    ''' </summary>
    Public Function Start(args As String) As Process
        Return Process.Start(New ProcessStartInfo(Root & "/start", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
    End Function

    ''' <summary>
    ''' Runs a program through the start script in a pseudo-terminal, as a user does: under Mono,
    ''' Console.ReadKey returns at once when stdin is not a terminal. Stdin stays open; key is typed.
    ''' </summary>
    Public Function RunInTerminal(args As String, Optional key As String = "") As String
        Dim psi As New ProcessStartInfo("script", String.Format("-qfec ""{0}/start {1}"" /dev/null", Root, args)) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            p.StandardInput.Write(key)
            p.StandardInput.Flush()
            Dim output As Tasks.Task(Of String) = p.StandardOutput.ReadToEndAsync()
            Assert.True(p.WaitForExit(60000), args)
            Return output.Result
        End Using
    End Function

    ''' <summary>
    ''' Shows the form and takes one step on its thread every second and a half, as a user clicking;
    ''' after 30 s it is closed with Abort. Returns how it closed.
    ''' </summary>
    Public Function ShowWith(form As Form, ParamArray steps() As Action) As DialogResult
        Dim ticks As Integer = 0
        Using timer As New Windows.Forms.Timer With {.Interval = 1500}
            AddHandler timer.Tick, Sub()
                                       ticks += 1
                                       If ticks <= steps.Length Then
                                           form.BeginInvoke(steps(ticks - 1))
                                       ElseIf ticks = 20 Then
                                           form.DialogResult = DialogResult.Abort
                                       End If
                                   End Sub
            timer.Start()
            Return form.ShowDialog()
        End Using
    End Function

    Public Sub Click(form As Control, name As String)
        CType(form.Controls.Find(name, True)(0), Button).PerformClick()
    End Sub
End Module
