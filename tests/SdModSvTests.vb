''' <summary>
''' Starts sd_mod_sv, waits for it, and drives it as an IPC client. It checks that SendURL saves
''' pages, that URLs sent while a page is loading are queued, that NaviStop drops a pending save,
''' and that SendMessage blocks on a message box.
''' </summary>
Public Class SdModSvTests
    <Fact>
    Sub SavesEachUrlSentOverIpcStopsAndShowsMessages()
        Dim dir As String = NewDir()
        Dim sv As Process = Start("sd_mod_sv")
        Try
            Thread.Sleep(5000)
            Dim cli As New ipclib.IpcClient()
            For Each name As String In {"one", "two"}
                cli.SharedObject.SendURL(Base & name, Path.Combine(dir, name))
                Thread.Sleep(2000)
                Assert.Equal("<html><head><title>page</title></head><body>/" & name & "</body></html>", IO.File.ReadAllText(Path.Combine(dir, name)))
            Next
            ' A URL sent while a page loads is taken once that page is saved.
            cli.SharedObject.SendURL(Base & "slow", Path.Combine(dir, "first"))
            ' Run as a task with a 10-second limit, so a SendURL that blocks while the slow page
            ' is loading fails the test instead of hanging it.
            Assert.True(Tasks.Task.Run(Sub() cli.SharedObject.SendURL(Base & "one", Path.Combine(dir, "after"))).Wait(10000))
            Thread.Sleep(2000)
            Assert.Contains("/slow", IO.File.ReadAllText(Path.Combine(dir, "first")))
            Assert.Contains("/one", IO.File.ReadAllText(Path.Combine(dir, "after")))
            cli.SharedObject.SendURL(Base & "slow", Path.Combine(dir, "slow"))
            ' Stopping right after the slow URL is sent must leave no file, which is checked after
            ' a 4-second wait.
            cli.SharedObject.NaviStop()
            Thread.Sleep(4000)
            Assert.False(IO.File.Exists(Path.Combine(dir, "slow")))
            ' The message box blocks the call until it is closed.
            Dim message As Tasks.Task = Tasks.Task.Run(Sub() cli.SharedObject.SendMessage("hello"))
            Thread.Sleep(2000)
            Assert.False(message.IsCompleted)
            ' The message box is found by listing the X window tree and looking for a window
            ' titled OK.
            Dim windows As Process = Process.Start(New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Assert.Contains("""OK"": ()", windows.StandardOutput.ReadToEnd())
        Finally
            sv.Kill()
        End Try
    End Sub
End Class
