''' <summary>
''' The log and the file write the dialogs use, in the style of sd_mod_com's.
''' </summary>
Public Module Util
    Private logfile As String = My.Application.Info.DirectoryPath & "\Sedori_tool.log"

    ''' <summary>
    ''' Appends one time-stamped line in Shift_JIS to Sedori_tool.log beside the program; a line
    ''' that cannot be written is dropped.
    ''' </summary>
    Public Sub applogput(mes As String)
        Try
            Using srtmp As New IO.StreamWriter(logfile, True, System.Text.Encoding.GetEncoding("shift_jis"))
                srtmp.Write("[" & Now & "] " & mes & vbCrLf)
            End Using
        Catch ex As Exception
            Debug.Print("log error. {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the file in Shift_JIS, making its folder first. Returns False if it could not.
    ''' </summary>
    Public Function simplesave(path As String, str As String) As Boolean
        Try
            Dim dir As String = IO.Path.GetDirectoryName(path)
            If dir <> "" Then
                IO.Directory.CreateDirectory(dir)
            End If
            Using sw As New IO.StreamWriter(path, False, System.Text.Encoding.GetEncoding("shift_jis"))
                sw.Write(str)
            End Using
            applogput("save ... " & path)
            Return True
        Catch ex As Exception
            applogput("write error ... " & path & " " & ex.Message)
            Return False
        End Try
    End Function
End Module
