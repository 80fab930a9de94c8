''' <summary>
''' Copies /bin/sleep under the names sd_mod_com and sd_mod_sv and starts each copy for 60 seconds.
''' It then runs sd_mod_kill, which must report zero alive of both kinds and end every sleeper
''' within a second.
''' </summary>
Public Class SdModKillTests
    <Fact>
    Sub KillsEveryComAndSvProcess()
        Dim dir As String = NewDir()
        Dim sleepers As New List(Of Process)
        For Each name As String In {"sd_mod_com", "sd_mod_sv"}
            IO.File.Copy("/bin/sleep", Path.Combine(dir, name))
            sleepers.Add(Process.Start(Path.Combine(dir, name), "60"))
        Next
        Dim kill As Process = Start("sd_mod_kill")
        Dim output As String = kill.StandardOutput.ReadToEnd()
        Assert.Contains("com Alive count:0", output)
        Assert.Contains("sv  Alive count:0", output)
        Assert.All(sleepers, Sub(p) Assert.True(p.WaitForExit(1000)))
    End Sub
End Class
