Imports System
Imports System.IO
Imports System.Text
Imports ipclib
Imports WebKit

''' <summary>
''' Description of MainForm.
''' </summary>
Public Partial Class MainForm
     ''' <summary>
     ''' Hosts a WebKit browser that, on requests received over IPC, navigates to a URL and saves
     ''' the finished page's HTML to a file. Two lock files under the application data folder
     ''' coordinate this. One is held for the process lifetime to keep a single instance. The other
     ''' is held from when an IPC URL is accepted until the page completes or is stopped, so later
     ''' IPC requests wait. An IPC event arrives off the form's thread, takes the navigation lock,
     ''' and is marshalled to the form thread to navigate. DocumentCompleted saves the text and
     ''' releases the lock.
     ''' </summary>
     Private filepath as String = "out.txt"
	Dim moduleDir As String = "sedori_tool_module"
	''' <summary>
	''' The lock files live in a subfolder named by moduleDir inside the per-user roaming
	''' application data folder.
	''' </summary>
	Dim appdir As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & moduleDir
	Dim singlefile As String = appdir & "\sd_mod_sv.lock"
    ''' <summary>
    ''' single_sw stays open for the whole process, so sd_mod_sv.lock stays locked as long as the
    ''' form lives.
    ''' </summary>
    Private single_sw as StreamWriter
    Dim navilockFile As String = appdir & "\navigate.lock"
    ''' <summary>
    ''' navilock_sw holds navigate.lock from when an IPC URL is accepted until DocumentCompleted or
    ''' navigationStop closes it.
    ''' </summary>
    Private navilock_sw as StreamWriter
    
    
	Public Sub New()
		' The Me.InitializeComponent call is required for Windows Forms designer support.
		Me.InitializeComponent()
		
		' A second instance cannot open the already-open lock file and exits at once, before the
		' form is shown.
		If Not singleload(single_sw, singlefile) Then
			Environment.Exit(0)
		End If
	End Sub
	
	Public Sub MainFormLoad(sender As Object, e As EventArgs)
		Dim ipc As IpcServer 
		ipc = New IpcServer()
		
		' These events are raised off the form's thread, which is why the handlers below check
		' InvokeRequired.
		AddHandler ipc.SharedObject.ReceivedMessage, AddressOf ReceivedMessage
		AddHandler ipc.SharedObject.ReceivedURL, AddressOf ReceivedURL
        AddHandler ipc.SharedObject.navigationStop, AddressOf navigationStop
	End Sub
	
	
	Public Sub ReceivedMessage(msg As String)
		MsgBox(msg, MsgBoxStyle.OkOnly, Nothing)	
	End Sub
	Public Delegate Sub delegate_ReceivedURL(url As String, path As String)
	
	Public Sub ReceivedURL(url As String, path As String)
		' cross thread
		If InvokeRequired Then
			' if single, not fork process, if block.
			' It waits here, off the form's thread, where the page loading now can complete and unlock.
	        While not singleload(navilock_sw, navilockFile)
				System.Threading.Thread.Sleep(300)			
			End While
			' The lock is taken before Invoke, so the form-thread branch never takes it itself.
			Dim d As New delegate_ReceivedURL(AddressOf Me.ReceivedURL)
			' Invoke is synchronous, so the IPC call returns only once navigation has been
			' started.
			Invoke(d, url, path)
		Else
			' An empty path keeps the previous output file.
			setpath(path)
			Text = "navigate."
	        urlBox.Text = url
	        pathBox.Text = path
			webkb.Navigate(url)
		End If
	End Sub
    
    
    
    Public Sub navigationStop()
        Debug.Print("stop action.")
		
		' cross thread
		If InvokeRequired Then
			Dim d As New delegate_navigationStop(AddressOf Me.navigationStop)
			Invoke(d)
		Else
            ' 停止したいのは自身だが、targetは必ずしも同期していない
            ' return結果を空にしても領域は再確保されてしまい、
            ' 先のリクエストで確保した領域とかち合う。
            webkb.Stop()
			Text = "stop."
			' Releasing the lock lets a ReceivedURL call waiting in its polling loop proceed.
			unlock(navilock_sw)
		End If
    End Sub
    
    Public Delegate Sub delegate_navigationStop()
    
	Sub setpath(path as String)
		if path <> "" then
			filepath = path.Trim
		End If
	End Sub
	
	
	Sub Button1Click(sender As Object, e As EventArgs)
		setpath(pathBox.Text)
		' Navigating by button does not take the navigation lock.
		webkb.Navigate(urlBox.Text)
	End Sub
	
	Sub Button2Click(sender As Object, e As EventArgs)
		navigationStop()
	End Sub
	
	
	Sub WebkbDocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
		Dim src As String
		
		Debug.Print("complete.")
		Text = "comp."
		
		src = webKb.DocumentText
        ' Each completed document overwrites the file at filepath.
        simplesave(filepath, src)
		unlock(navilock_sw)
	End Sub
	
	Sub WebkbDownloadBegin(sender As Object, e As FileDownloadBeginEventArgs)
		
	End Sub
	
	Sub WebkbNavigated(sender As Object, e As WebBrowserNavigatedEventArgs)
		
	End Sub
	
	Sub WebkbNavigating(sender As Object, e As WebBrowserNavigatingEventArgs)
		
	End Sub
	
	sub WebkbError(sender As Object, e As WebKitBrowserErrorEventArgs)
		Debug.Print("ERROR.")
	End Sub
	
	''' <summary>
	''' Whitespace-only text counts as success and nothing is written. Otherwise it makes up to six
	''' attempts (retry 0 to 5), sleeping one second after each failure, and returns False once
	''' retry reaches 6.
	''' </summary>
	Function simplesave(path As String, str As String) As Boolean
        ' same behavior in python
        If str.Trim = String.Empty Then
            Return True 
        End If
		Dim retry As Integer = 0
        Do
        	Try
        		If not mkworkdir(path) Then
        			Return False
        		End If
        		
        		' https://docs.microsoft.com/ja-jp/dotnet/standard/io/how-to-write-text-to-a-file
        		Dim utf8nBOM As New UTF8Encoding(False)
        		' Writes UTF-8 without a BOM and overwrites any existing file.
        		Using sw As New StreamWriter(path, false, utf8nBOM)
        			sw.Write(str)
        		End Using
        		Return True
        	Catch ex as Exception
        		Debug.Print("write error. {0}", retry)
        		System.Threading.Thread.Sleep(1000)
        	End Try
        	
        	retry = retry + 1
        Loop While retry <= 5
        ' write error
        Return False
	End Function 
	
	Function mkworkdir(path As String) As Boolean
		Dim workdir As String = System.IO.Path.GetDirectoryName(path)
		' A bare name such as "out.txt" has an empty directory part, meaning the current
		' directory, so nothing needs creating.
		If workdir = "" OrElse Directory.Exists(workdir) Then
			Return True
		End If
		try
			Directory.CreateDirectory(workdir)
		Catch ex as Exception
			Return False
		End Try
		Return True
	End Function 
	
	''' <summary>
	''' The open fails while another writer holds the file, which is what makes it act as a lock.
	''' The writer is returned ByRef so the caller keeps it open.
	''' </summary>
	Function singleload(ByRef streamWriter As StreamWriter, lockfile As String) As Boolean
		Try 
			Debug.Print("lock :{0}", lockfile)
    		streamWriter = New StreamWriter(lockfile, true)
        Catch e As Exception
            Debug.Print(e.Message)
            Return False
        End Try
		Return True
	End Function
	
	''' <summary>
	''' Closing the writer frees the file for the next singleload on it.
	''' </summary>
	Sub unlock(ByRef lockStream As StreamWriter)
		If Not lockStream Is Nothing Then
			Try
		    	lockStream.Close
				Debug.Print("unlock: {0}", navilockFile)
			Catch ex As Exception
				Debug.Print("error:{0}{1}{2}", ex.Message, vbLF, ex.StackTrace)
			End Try
		End If
	End Sub
End Class
