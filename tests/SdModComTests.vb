''' <summary>
''' Drives the sd_mod_com command line through a terminal and checks what it leaves on disk: the
''' page in FILE, a status digit in FILE.status and, for HTTP errors, the code in FILE.err. Each
''' test instance gets a fresh directory, and Download clears the old status before each run. The
''' cases cover plain downloads, cookie mode, timeouts, the cookie-file and user-agent arguments, a
''' proxy argument, and the __webb__ and __webk__ URL prefixes. The __webk__ case also starts an
''' sd_mod_sv process and kills it afterwards.
''' </summary>
Public Class SdModComTests
    Private ReadOnly dir As String = NewDir()
    Private ReadOnly file As String = Path.Combine(dir, "page.html")

    ''' <summary>
    ''' Runs sd_mod_com URL FILE and the rest of the arguments; returns FILE.status.
    ''' </summary>
    Private Function Download(url As String, rest As String) As String
        ' Deleting first means ReadAllText throws if a run writes no status, instead of returning
        ' the value left by an earlier run.
        IO.File.Delete(file & ".status")
        RunInTerminal(String.Format("sd_mod_com {0} {1} {2}", url, file, rest))
        Return IO.File.ReadAllText(file & ".status")
    End Function

    <Fact>
    Sub NoArgumentsPrintVersionAndUsage()
        Dim output As String = RunInTerminal("sd_mod_com", "x")
        Assert.Contains("version: 1.200", output)
        Assert.Contains("usage : -cookie  [URL] [File]", output)
    End Sub

    <Fact>
    Sub VersionWritesVersionDatBesideTheProgram()
        ' The file is removed beforehand, so the assertion proves this run wrote version.dat under
        ' Root's bin folder and did not write it beside the log path given as the argument.
        IO.File.Delete(Root & "/bin/version.dat")
        RunInTerminal("sd_mod_com -version " & Path.Combine(dir, "log.txt"))
        Assert.Equal("1.200", IO.File.ReadAllText(Root & "/bin/version.dat"))
    End Sub

    <Fact>
    Sub CookieModeSavesTheSetCookieHeader()
        RunInTerminal(String.Format("sd_mod_com -cookie {0}setcookie {1}", Base, file))
        Assert.Equal("id=42; path=/", IO.File.ReadAllText(file))
        Assert.Equal("4", IO.File.ReadAllText(file & ".status"))
        ' The same FILE is reused, so the next assertion needs the 5 from this run to replace the
        ' 4 from the first run.
        RunInTerminal(String.Format("sd_mod_com -cookie {0}404 {1}", Base, file))
        Assert.Equal("5", IO.File.ReadAllText(file & ".status"))
        Assert.Equal("404", IO.File.ReadAllText(file & ".err"))
    End Sub

    <Fact>
    Sub PlainDownloadSavesThePage()
        Assert.Equal("4", Download(Base & "one", "10"))
        Assert.Contains("<body>/one</body>", IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Sub HttpErrorWritesItsCodeAndStatus5()
        Assert.Equal("5", Download(Base & "404", "10"))
        Assert.Equal("404", IO.File.ReadAllText(file & ".err"))
    End Sub

    <Fact>
    Sub ServerSlowerThanTheTimeoutEndsWithStatus5()
        Assert.Equal("5", Download(Base & "slow", "1"))
        ' A timeout ends with status 5 like an HTTP error, but unlike an HTTP error it leaves no
        ' .err file.
        Assert.False(IO.File.Exists(file & ".err"))
    End Sub

    <Fact>
    Sub CookieFileAndUserAgentFollowTheArguments()
        Dim cookieFile As String = Path.Combine(dir, "cookie.txt")
        IO.File.WriteAllText(cookieFile, "sess=abc")
        ' After the timeout come a log path, a cookie file and a flag. With the file present and
        ' the flag true, the echo page shows the cookie and a user agent. Passing skip for both
        ' leaves both values empty.
        Download(Base & "echo", String.Format("10 {0}/log.txt {1} true", dir, cookieFile))
        Assert.Contains("Cookie=sess=abc" & vbLf & "UA=Mozilla/4.0" & vbLf, IO.File.ReadAllText(file))
        Download(Base & "echo", "10 " & dir & "/log.txt skip skip")
        Assert.Contains("Cookie=" & vbLf & "UA=" & vbLf, IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Sub NetoffThroughTheProxyCarriesR18flg()
        Assert.Equal("4", Download("http://www.netoff.co.jp/echo", String.Format("10 {0}/log.txt {0}/missing.txt true {1}", dir, Base)))
        Assert.Contains("Cookie=r18flg=1" & vbLf & "UA=Mozilla/4.0" & vbLf & "Url=http://www.netoff.co.jp", IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Sub HiddenBrowserSavesThePage()
        Assert.Equal("4", Download("__webb__" & Base & "two", "10"))
        Assert.Contains("<body>/two</body>", IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Sub HiddenBrowserOnAnErrorPageGivesStatus6()
        Assert.Equal("6", Download("__webb__http://127.0.0.1:1/", "10"))
    End Sub

    <Fact>
    Sub BrowserServerSavesThePageSentOverIpc()
        Assert.Equal("4", Download("__webk__" & Base & "slow", "20"))
        Assert.Contains("<body>/slow</body>", IO.File.ReadAllText(file))
        ' A running server that has loaded a page once writes the next quick one before the watch would have begun.
        Dim sv As Process = Start("sd_mod_sv")
        Try
            Dim page As String = "file://" & Path.Combine(dir, "in.html")
            IO.File.WriteAllText(Path.Combine(dir, "in.html"), "<body>local</body>")
            ' Gives the server time to start before the first request reaches it.
            Thread.Sleep(5000)
            ' Its result is not checked: this call only makes the server load a page once.
            Download("__webk__" & page, "5")
            Assert.Equal("4", Download("__webk__" & page, "5"))
            Assert.Equal("<body>local</body>", IO.File.ReadAllText(file))
        Finally
            sv.Kill()
        End Try
    End Sub
End Class
