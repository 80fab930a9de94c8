' Kills every process named sd_mod_com, then every one named sd_mod_sv, printing each id and
' window title. It then waits one second and prints how many of each remain. An exception at any
' step skips the rest, prints its message and stack trace, and waits for a key.
Imports System.Threading

Module Program

    Sub Main()

        Try
            Dim ps As Process() = Process.GetProcessesByName("sd_mod_com")

            Dim p As Process
            For Each p In ps
                Console.WriteLine("Alive:{0} / {1}", p.Id, p.MainWindowTitle)
                p.Kill()
            Next

            ' A fresh lookup is needed because ps still holds the sd_mod_com array.
            ps = Process.GetProcessesByName("sd_mod_sv")

            Dim p2 As Process
            For Each p2 In ps
                Console.WriteLine("Alive:{0} / {1}", p2.Id, p2.MainWindowTitle)
                p2.Kill()
            Next

            ' 1秒待ってました
            Thread.Sleep(1000)

            ' 居ないことを確認したかったので
            ps = Process.GetProcessesByName("sd_mod_com")
            Console.WriteLine("com Alive count:{0}", ps.Length)

            ps = Process.GetProcessesByName("sd_mod_sv")
            Console.WriteLine("sv  Alive count:{0}", ps.Length)
            ' 1秒待ってました
            Thread.Sleep(1000)

        Catch ex As Exception
            Console.WriteLine("kill error: {0}{1}{2}", ex.Message, vbLf, ex.StackTrace)
            Console.ReadKey(True)
        End Try

    End Sub

End Module
