' A command-line fetcher that saves one URL to a file and reports the result in sibling files:
' FILE.status holds a numeric stage or result code and FILE.err an error code, while log lines go
' to the log file or a desktop fallback. Main chooses one of four paths from the arguments. These
' are a plain asynchronous download, a cookie-only fetch that saves the Set-Cookie header, an
' in-process hidden browser for URLs prefixed __webb__, or a separate server process driven over
' IPC for URLs prefixed __webk__. Module-level fields carry the parsed arguments and shared state
' (statuscode, errorcode, timeout, the client) between Main, the event handlers and the timer.
' Each path ends the process with Environment.Exit at its completion point.
Imports ipclib
Imports System
Imports System.Net
Imports System.IO.Path
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Windows.Forms


Module Program
	Private Const version as String = "1.200"
	Private tmpdirname as String = ".tmp"
	Private tmpfilename as String = ""
	Private logfile as String = "log"
	''' <summary>
	''' Seconds. It is passed to the hidden browser, used as the watcher wait in webkDown, and
	''' counted down once per Timer1 tick in down.
	''' </summary>
	Private timeout as Integer = 30
	Private exitflg as Boolean = false
	''' <summary>
	''' Path of a file whose text becomes the Cookie header, or the literal "skip" to disable
	''' cookies; left empty, simpleload returns "none" and no cookie is sent.
	''' </summary>
	Private sevenCookieFile As String = ""
	Private useragentBool As Boolean = True
	Private Const skip As String = "skip"
	Private Const Head_webb As String = "__webb__"
	Private Const Head_webk As String = "__webk__"
	Private Const Json_file As String = "searchResultsJson.html"
	private Const aws_jp as String = "ecs.amazonaws.jp"
	private proxySV As String = ""
	''' <summary>
	''' When false, the server process is started with a hidden window.
	''' </summary>
	private bool_webkit_prt As Boolean = true
	Dim rundirname As String = My.Application.Info.DirectoryPath
	Dim moduleDir As String = "sedori_tool_module"
	Dim appdir As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\" & moduleDir
	private svexe As String = rundirname & "\sd_mod_sv.exe"
	''' <summary>
	''' Held by the running server, so webkDown reads a failed delete of it as "server already up".
	''' </summary>
	Private svLockFile As String = appdir & "\sd_mod_sv.lock"
	''' <summary>
	''' webkDown polls until this file can be deleted before it connects and sends a URL.
	''' </summary>
	Private svNaviLockFile As String = appdir & "\navigate.lock"
	''' <summary>
	''' Restarted in Main just before the fetch; its elapsed milliseconds go into the End log line.
	''' </summary>
	Private sw As New Stopwatch()

	Private downloadClient As WebClientEx = Nothing
	''' <summary>
	''' Ticks every 1000 ms once down starts it, so each tick spends one second of timeout.
	''' </summary>
	Private Timer1 As New System.Timers.Timer(1000)
	''' <summary>
	''' Written to FILE.status: 0 to 3 mark setup stages in down and downcookie, 4 is success, 5 is
	''' failure or timeout, 6 is an error page, 9 is an unclassified error.
	''' </summary>
	Private statuscode As Integer = 0
	''' <summary>
	''' Written to FILE.err; it stays "100" until a handler replaces it.
	''' </summary>
	Friend errorcode As String = "100"
	Private htmlsource As String = ""
	private logprefix as string
	private ck as string = ""

	Private cli As IpcClient
	Dim bit() As Byte

  public desktop as String = System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
  public sdlogdir as String = desktop & "\sdlog"

	<STAThread()>
	Sub Main()
		Dim args() As String
		Dim url As String
		' Index 0 is the program path, so user arguments start at 1 and Length counts one more
		' than they do.
		args = System.Environment.GetCommandLineArgs
		If args.Length > 1 Then
		  if args(1) = "-version" then
		    if args.Length > 2 then
		      logfile = args(2)
		    end if
		    outversion()
		    applogput("End   ... tool version " & version)
		    System.Environment.Exit(0)
		  elseif args(1) = "-cookie" then
		    dim ckurl as String = ""
		    if args.Length > 3 then
		      ckurl = args(2)
		      tmpfilename = args(3)
		    else
		      goto arg0
		    end if
		    ckurl = unescape(ckurl)
		    Console.WriteLine(string.Format("url:{0} to file:{1}",ckurl, tmpfilename))
		    sw.Restart()
		    downcookie(ckurl, tmpfilename)
		  else
		    ' Positional form: URL and FILE are required, and each later option is read only if
		    ' present. For example, "prog URL FILE 60" gives Length 4, so only timeout changes, to
		    ' 60.
		    if args.Length < 3 then
		      goto arg0
		    end if
		    url = args(1)
		    tmpfilename = args(2)
        if args.Length > 3  Then
          timeout = int32.Parse(args(3))
        end if
        if args.Length > 4 then
          logfile = args(4)
        end if
        if args.Length > 5 then
          sevenCookieFile = args(5)
        end if
        if args.Length > 6 then
          if args(6) = skip then
            useragentBool = false
          end if
        end if
        if args.Length > 7 then
          proxySV = args(7)
        end if
        if args.Length > 8 then
          bool_webkit_prt = CBool(args(8))
        end if
		    url = unescape(url)
		    Console.WriteLine(string.Format("url:{0} to file:{1}",url, tmpfilename))
		    sw.Restart()
        if url.StartsWith(Head_webb) Then
          dim url2 As String = Regex.Replace(url, "^" & Head_webb, "")
          webbDown(url2, tmpfilename)
        elseif url.StartsWith(Head_webk) Then
          dim url2 As String = Regex.Replace(url, "^" & Head_webk, "")
          webkDown(url2, tmpfilename)
        else
          down(url, tmpfilename)
        end If
      end if
		else
		  arg0:
			exitflg = True
			Console.WriteLine("version: " & version )
			Console.WriteLine("usage : [URL] [FILE] [Timeout] [Logfile] [sevencookiePath or skip] [useragent true/skip] [proxy] [webkit_screen]")
			Console.WriteLine("usage : -cookie  [URL] [File]")
		End If
		' down and downcookie return as soon as their asynchronous work starts, so this key wait
		' keeps the process alive until a completion handler calls Environment.Exit.
		Console.WriteLine("wait.")
		Console.ReadKey(True)
	End Sub

  ''' <summary>
  ''' Makes sure the server process runs, waits until it is ready, sends it the URL and target file
  ''' over IPC, then watches for that file to be written.
  ''' </summary>
  public sub webkDown(url As String, file As String)

		Console.WriteLine("webkit")
		Dim newps As System.Diagnostics.Process
		applogput("Start ... tool version " & version )
		applogput(string.Format("webkit download... {0}", url))

    Try
      ' Deleting a missing file does not throw, so the server gets started. If a running server
      ' holds the lock, the delete raises IOException, which skips the start and lands in the
      ' handler below.
      System.IO.File.Delete(svLockFile)
      applogput("starting server..." & svexe)
      if System.IO.File.Exists(svexe) = false then
        applogput("not found svexe ..." & svexe)
        System.Environment.Exit(0)
      End If
      Dim psi As New System.Diagnostics.ProcessStartInfo()
      psi.FileName = svexe
      ' 実行するファイル名
      If bool_webkit_prt then
        ' 既定のアプリケーションで開く
      else
        psi.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden
        psi.UseShellExecute = True
      End If
      newps = System.Diagnostics.Process.Start(psi)
      ' A fixed 3 s grace period for the new process before readiness polling begins.
      System.Threading.Thread.Sleep(3000)
    Catch ioex As System.IO.IOException
      Console.WriteLine("sv running. lock-> {0}", svLockFile)
      applogput("sv running now. lock-> " & svLockFile)
    Catch e As Exception
      applogput("server program error.:"&e.Message & vbLf & e.StackTrace)
      System.Environment.Exit(0)
    End Try

    ' wait navigate
    Dim bool_navigate As Boolean = False
    ' Retries once a second with no upper limit until navigate.lock can be deleted.
    Do
      Try
        System.IO.File.Delete(svNaviLockFile)
        bool_navigate = True
        applogput(string.Format("navigate ok.({0})", svNaviLockFile))
      Catch ioex As Exception
				Console.WriteLine("IOerror :{0}",ioex.Message)
				applogput(string.Format("navigate Ng lock...{1} :{0}",ioex.Message, svNaviLockFile))
        System.Threading.Thread.Sleep(1000)
      End Try
    Loop While bool_navigate = False

		Try
		  applogput("connect.")
		  cli = new IpcClient()
		Catch err As Exception
			Console.WriteLine("connect error :{0}{1}{2}",err.Message,vbLf,err.StackTrace)
			applogput( string.Format("connect error :{0}{1}{2}",err.Message,vbLf,err.StackTrace))
			System.Environment.Exit(0)
		end Try

    Dim loopi as integer = 1
    Do
      ' Removed first so that any file present after the send is the server's new output.
      If System.IO.File.Exists(file)
        System.IO.File.Delete(file)
      End If
	try
      applogput("navigate. " & url & vbLf & file)
	  cli.SharedObject.SendURL(url, file)
	catch err As Exception
		Console.WriteLine("running error :{0}{1}{2}",err.Message,vbLf,err.StackTrace)
		applogput( string.Format("navigate error :{0}{1}{2}",err.Message,vbLf,err.StackTrace))
		Console.ReadKey(True)
		System.Environment.Exit(0)
	end Try
      Console.WriteLine("KANSI ... ")
      ' Watches only last-write changes to the target name, in the current directory when file has
      ' no folder part.
      Dim fw As New System.IO.FileSystemWatcher
      Dim filedir as String = System.IO.Path.GetDirectoryName(file)
      if filedir = "" Then
        fw.Path = ".\"
      Else
        fw.Path = filedir
      End If
      fw.Filter = System.IO.Path.GetFileName(file)
      applogput("kansi ..." & filedir & vbLf & file)
      fw.NotifyFilter = System.IO.NotifyFilters.LastWrite
      fw.IncludeSubdirectories = False
      dim wres as System.IO.WaitForChangedResult = Nothing
      ' AWS URLs get one-second waits, stopping and resending the navigation each time, for up to
      ' ten tries. Other URLs get a single wait of the full timeout, e.g. 30 s is 30000 ms, and a
      ' timeout ends the process.
      ' Watching begins first: a write before the check is seen by it, a later one by the watcher.
      fw.EnableRaisingEvents = True
      If System.IO.File.Exists(file) Then
        ' The server wrote the file before the watch began (it was deleted before the send).
        wres.ChangeType = IO.WatcherChangeTypes.Created
        wres.Name = fw.Filter
      ElseIf url.IndexOf(aws_jp) > -1 then
        wres = fw.WaitForChanged(IO.WatcherChangeTypes.All, 1000)
        If wres.TimedOut Then
          cli.SharedObject.NaviStop()
          Console.WriteLine("タイムアウトしました。")
          applogput( loopi.ToString &" AWS Timeout... RunningTime: " & sw.ElapsedMilliseconds.ToString)
          System.Threading.Thread.Sleep(1000)
          sw.Restart
          loopi = loopi + 1
          continue do
        End If
      Else
      wres = fw.WaitForChanged(IO.WatcherChangeTypes.All, timeout*1000)
      If wres.TimedOut Then
        cli.SharedObject.NaviStop()
        Console.WriteLine("タイムアウトしました。")
          applogput( "Timeout..." & timeout.ToString & " RunningTime: " & sw.ElapsedMilliseconds.ToString)
          System.Environment.Exit(0)
      End If
      End if

      Select Case wres.ChangeType
        Case IO.WatcherChangeTypes.Changed
          Console.WriteLine("ファイル 「" & wres.Name & "」が変更されました。")
        Case IO.WatcherChangeTypes.Created
          Console.WriteLine("ファイル 「" & wres.Name & "」が作成されました。")
        Case IO.WatcherChangeTypes.Deleted
          Console.WriteLine("ファイル 「" & wres.Name & "」が削除されました。")
        Case IO.WatcherChangeTypes.Renamed
          Console.WriteLine("ファイル 「" & wres.OldName & "」の名前が「" & wres.Name & "」に変更されました。")
      End Select
      ' The first detected write counts as success and exits, so the loop only repeats through the
      ' AWS timeout branch.
      statuscode = 4
      outstatus()
      Console.WriteLine("End   ... tool version " & version & " RunningTime: " & sw.ElapsedMilliseconds.ToString)
      applogput("End   ... tool version " & version & " RunningTime: " & sw.ElapsedMilliseconds.ToString)
      Debug.Print("RunningTime: {0}", sw.ElapsedMilliseconds)
      System.Environment.Exit(0)
      loopi = loopi + 1
    Loop while loopi <= 10
    System.Environment.Exit(0)
  End Sub

  ''' <summary>
  ''' Loads the URL in a NonDispBrowser with the same timeout and saves DocumentText to tmpfilename,
  ''' which Main also passes as file.
  ''' </summary>
  public sub webbDown(url As String, file As String)
		applogput("Start ... tool version " & version )
    Dim naviret As Boolean
    Dim ndb As New NonDispBrowser(timeout)
    AddHandler ndb.NavigateError,AddressOf ndb_NavigateError
    applogput(string.Format("webbrowser download... {0}", url))
    ' NavigateError can fire during this call and write FILE.err, while statuscode is still
    ' decided here.
    naviret = ndb.NavigateAndWait(url)
    dim doc as HtmlDocument = ndb.Document
    dim html As String = ndb.DocumentText
    If naviret Then
      simplesave(tmpfilename, html)
      statuscode = 4
      applogput( string.Format("webbrowser download...ok. [{0}]",tmpfilename))
      If errorPageCheck(doc) Then
        statuscode = 6
      End If
    Else
      statuscode = 5
      applogput("webbrowser download...timeout.")
    End If
    outstatus()
    sw.Stop()
    applogput("End   ... tool version " & version & " RunningTime: " & sw.ElapsedMilliseconds.ToString)
    Debug.Print("RunningTime: {0}", sw.ElapsedMilliseconds)
    System.Environment.Exit(0)
  End sub

  ''' <summary>
  ''' Stores the HTTP status of a failed navigation as errorcode and writes FILE.err at once;
  ''' statuscode is left to webbDown.
  ''' </summary>
  public sub ndb_NavigateError(sender as Object, e As WebBrowserNavigateErrorEventArgs)
    debug.print("error {0} , {1}",e.Url , e.StatusCode)
    applogput(string.Format("error {0} , {1}",e.Url , e.StatusCode))
    errorcode = CStr(e.StatusCode)
    outerror
  End Sub

	public sub download(url As String, file As String)
		' A synchronous transfer with no UI, a 60000 ms connection timeout, overwrite on and empty
		' credentials.
		My.Computer.Network.DownloadFile(url, file, "", "", False, 60000, True, FileIO.UICancelOption.DoNothing)
	End Sub

	''' <summary>
	''' Sets up an asynchronous file download with optional User-Agent, cookie and proxy. The result
	''' arrives in downloadClient_DownloadFileCompleted, and Timer1 cancels the download when
	''' timeout runs out.
	''' </summary>
	public sub down(url As String, file As String)
		applogput("Start ... tool version " & version )
		' Stage markers; once Timer1 runs, each tick writes the current value to FILE.status.
		statuscode = 0
	  Dim uri As New Uri(url)
		statuscode = 1
    downloadClient = new WebClientEx()
		statuscode = 2
		If useragentBool Then
  		applogput("set User-Agent")
  		downloadClient.Headers.Add("User-Agent", "Mozilla/4.0")
		Else
		  applogput("SKIP User-Agent")
		End If
		' The cookie file and the host checks below apply only when the cookie argument is not
		' "skip".
		if sevenCookieFile = skip Then
		  applogput("ck...skip")
		Else
  		applogput("ck..." & sevenCookieFile)
  		ck = simpleload(sevenCookieFile)
  		' simpleload returns "none" for a missing file and "" after failed reads, and both mean no
  		' cookie is sent.
  		if ck = "none" OrElse ck.Trim = "" then
  		  applogput(string.Format("cookie null or nothing. {0}",ck))
  		else
  		  applogput("cookie set.")
  		  downloadClient.Headers(System.Net.HttpRequestHeader.Cookie) = ck
  		End If
			If url.IndexOf("www.7netshopping.jp") > -1 Then
				
			ElseIf url.IndexOf("www.netoff.co.jp") > -1 Then
			
        ' For the second listed host, a fresh container carries r18flg=1 for this URI, and
        ' WebClientEx attaches it to each request.
        downloadClient.CookieContainer = New CookieContainer()
			  downloadClient.CookieContainer.Add(uri, New Cookie("r18flg", "1"))
			End If
	End If
    if proxysv <> "" Then
      Debug.Print("use proxy server... {0}", proxysv)
      applogput(string.Format("use proxy server... {0}", proxysv))
      downloadClient.Proxy = new WebProxy(proxysv)
    End If
		AddHandler downloadClient.DownloadProgressChanged, AddressOf downloadClient_DownloadProgressChanged
		AddHandler downloadClient.DownloadDataCompleted, AddressOf downloadClient_DownloadDataCompleted
		AddHandler downloadClient.DownloadFileCompleted, AddressOf downloadClient_DownloadFileCompleted
		Debug.Print("download... {0}", url)
		applogput(string.Format("download... {0}", url))

    dim i as integer = 0
		Do
      ' Up to 10 attempts, one second apart, to create the target folder; the download starts even
      ' if all of them fail.
      if mkworkdir(file) Then
        Exit Do
      Else
        applogput(string.Format("mkdir error. {0} {1}",file,i))
        System.Threading.Thread.Sleep(1000)
      End If
      i = i + 1
		Loop While i <= 9

		downloadClient.DownloadFileAsync(uri, file)
		statuscode = 3
		AddHandler Timer1.Elapsed, AddressOf Timer1Tick
		Timer1.Start()
  End Sub

	Private Sub downloadClient_DownloadProgressChanged(sender As Object, e As System.Net.DownloadProgressChangedEventArgs)
		Debug.Print("down progress... {0}", e.ProgressPercentage)
		applogput(string.Format("down progress... {0}", e.ProgressPercentage))
	End Sub
	
	''' <summary>
	''' Maps the outcome to statuscode and errorcode, writes both, then exits. On error, the first
	''' number in the message becomes errorcode, e.g. "(404) Not Found" gives "404" with status 5.
	''' Without a number, name-resolution and connection failures (matched on the localized message
	''' text) give 5, and anything else gives 9.
	''' </summary>
	Private Sub downloadClient_DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
		' A cancelled download also carries the abort as its Error, so Cancelled is tested first.
		If e.Error IsNot Nothing AndAlso Not e.Cancelled Then
			Debug.Print("エラー:{0}", e.Error.Message)
			applogput(string.Format("エラー:{0}", e.Error.Message))
			Debug.Print("スタックトレース:{0}", e.Error.StackTrace)
			applogput(string.Format("スタックトレース:{0}", e.Error.StackTrace))
      errorcode = getnum_1(e.Error.Message)
      If IsNumeric(errorcode) Then
        statuscode = 5
      Else
        If e.Error.Message.IndexOf("リモート名を解決できません") > -1 Then
          errorcode = 5
          statuscode = 5
        ElseIf e.Error.Message.IndexOf("接続できません") > -1 Then
          errorcode = 5
          statuscode = 5
        Else
          errorcode = 9
          statuscode = 9
        End If
      End If
      outerror()
		Else
			' A cancel comes from Timer1Tick, which has already set statuscode to 5, so that value
			' is written.
			If e.Cancelled Then
				Debug.Print("キャンセルされました。")
				applogput("キャンセルされました。")
			Else
				statuscode = 4
				Debug.Print("ダウンロードが完了しました。")
				applogput("ダウンロードが完了しました。")
			End If
		End If
    outstatus()
    sw.Stop()
    applogput("End   ... tool version " & version & " RunningTime: " & sw.ElapsedMilliseconds.ToString)
		Debug.Print("RunningTime: {0}", sw.ElapsedMilliseconds)
    System.Environment.Exit(0)
	End Sub
		
'cookie download

	public sub downcookie(url As String, file As String)
		' Fetches the URL into memory only for its Set-Cookie response header; no cookie file,
		' User-Agent option or Timer1 applies on this path.
		applogput("Start ... tool version " & version )
		statuscode = 0
	  Dim uri As New Uri(url)
		statuscode = 1
		downloadClient = new WebClientEx()
		statuscode = 2
		downloadClient.Headers.Add("User-Agent", "Mozilla/4.0")
		
		If proxysv <> "" Then
      Debug.Print("use proxy server... {0}", proxysv)
      applogput(string.Format("use proxy server... {0}", proxysv))
      downloadClient.Proxy = new WebProxy(proxysv)
    End If
    AddHandler downloadClient.DownloadProgressChanged, AddressOf downloadClient_DownloadProgressChanged
    AddHandler downloadClient.DownloadDataCompleted, AddressOf downloadClient_DownloadDataCompleted
    Debug.Print("download... {0}", url)
    applogput(string.Format("download... {0}", url))
    Dim i as integer = 0
    Do
      if mkworkdir(file) Then
        Exit Do
      Else
        applogput(string.Format("mkdir error. {0} {1}",file,i))
        System.Threading.Thread.Sleep(1000)
      End If
      i = i + 1
    Loop While i <= 9
    downloadClient.DownloadDataAsync(uri)
    statuscode = 3
  End Sub

  ''' <summary>
  ''' The body bytes are ignored. On success, the Set-Cookie header text is saved as-is to
  ''' tmpfilename. On error, the first number in the message becomes errorcode with status 5.
  ''' </summary>
  private Sub downloadClient_DownloadDataCompleted(sender As Object, e As System.Net.DownloadDataCompletedEventArgs)
    If e.Error IsNot Nothing Then    ' error> Download
			errorcode = getnum_1(e.Error.Message)
			statuscode = 5
#If DEBUG Then
      Debug.Print("メッセージ:{0} コード:{1}", e.Error.Message, errorcode)
      applogput(string.Format("down error {0} , {1}",e.Error.Message , errorcode))
#End If
      outerror()
    Else
  		statuscode = 4
  		ck = downloadClient.ResponseHeaders(System.Net.HttpResponseHeader.SetCookie)
  		simplesave(tmpfilename,ck)
    End If
    outstatus()
    sw.Stop()
    applogput("End   ... tool version " & version & " RunningTime: " & sw.ElapsedMilliseconds.ToString)
    Debug.Print("RunningTime: {0}", sw.ElapsedMilliseconds)
    System.Environment.Exit(0)
  End Sub

	''' <summary>
	''' Returns "none" when the file is absent, the full text on the first successful read, or ""
	''' after six failed attempts one second apart.
	''' </summary>
	public Function simpleload(path As String) as String
		if IO.File.exists(path) = False Then
	  	return "none"
		end If
		for x as Integer = 0 to 5
   		Try
				Dim filereader As New System.IO.StreamReader(path )
  			Dim str As String = filereader.ReadToEnd()
				filereader.Close()
  			return str
		  Catch ex As Exception
        Debug.Print("load error. {0}",x)
				System.Threading.Thread.Sleep(1000)
			End Try
		Next
		return ""

  End Function

	''' <summary>
	''' Returns the first run of digits once commas are removed, e.g. "error 1,234 (5)" gives
	''' "1234"; with no digits it returns "".
	''' </summary>
	public function getnum_1(src As String) As String
		Dim retstr As String = ""
		src = src.Replace(",", "") ' "1,234,567"をコンマで分割してしまいます。
		Dim re As Regex = New Regex("(\d+)", RegexOptions.IgnoreCase)
		Dim m As Match = re.Match(src)
		If m.Success Then
		  retstr = m.Result("$1")
		End If
		Return retstr
	End Function


  ''' <summary>
  ''' Writes the status and counts timeout down by one; with timeout 30, the 30th tick cancels.
  ''' Later ticks cancel again until the completion handler exits.
  ''' </summary>
  public sub Timer1Tick(sender As Object, e As EventArgs)
    Debug.Print("Timer1Tick {0} status:{1}", timeout, statuscode)
    outstatus()
    timeout = timeout - 1
    if timeout <= 0 Then
      If downloadClient IsNot Nothing Then
        statuscode = 5
        downloadClient.CancelAsync()
      End If
    End If
  End Sub

	public sub outstatus()
		' The status file sits beside the output, e.g. out.html gives out.html.status, with the
		' number written as text.
		simplesave(tmpfilename & ".status", statuscode)
	End Sub

	Public Sub outerror()
		simplesave(tmpfilename & ".err", errorcode)
	End Sub

  Public Sub outversion()
  	' Written to the program folder, not beside the output.
  	simplesave(rundirname & "\version.dat", version)
  End Sub

  ''' <summary>
  ''' Appends one line in Shift_JIS. If logfile has no folder part or its folder is missing, the
  ''' line goes to the desktop log instead. A failed write is retried up to 1000 times with no
  ''' delay, and the line that finally succeeds is prefixed "&lt;&lt;AFTER&gt;&gt; ". logprefix is
  ''' shared with Desktoplog.
  ''' </summary>
  public sub applogput(mes as String)
    for x As Integer = 0 to 999
      Dim logdir As String = GetDirectoryName(logfile)
      If logdir = "" OrElse Not IO.Directory.Exists(logdir) Then
        Desktoplog(mes)
        Exit for
      End If

      Try
        Using srtmp As New IO.StreamWriter( logfile, true,System.Text.Encoding.GetEncoding("shift_jis"))
          srtmp.Write("[" & Now & "] " & logprefix & mes & vbCrLf)
        End Using
        logprefix = ""
      Catch ex As Exception
        logprefix = "<<AFTER>> "
        Continue For
      End Try
      Exit For
    Next
  End Sub

  ''' <summary>
  ''' Writes to sdlog\sdmod_desk.log on the desktop only if sdlog already exists; otherwise the line
  ''' is dropped.
  ''' </summary>
  public sub Desktoplog(mes as String)
    if Not IO.Directory.Exists(sdlogdir) Then
      return
    end If
    for x As Integer = 0 to 999
      Try
        Using srtmp As New IO.StreamWriter( sdlogdir & "\sdmod_desk.log", true,System.Text.Encoding.GetEncoding("shift_jis"))
          srtmp.Write("[" & Now & "] " & logprefix & mes & vbCrLf)
        End Using
        logprefix = ""
      Catch ex As Exception
        logprefix = "<<AFTER>> "
        Continue For
      End Try
      Exit For
    Next

  End Sub

	''' <summary>
	''' Overwrites path in Shift_JIS after making sure its folder exists. It tries up to six times,
	''' one second apart, and returns False if the folder cannot be made or every attempt fails.
	''' </summary>
	Public Function simplesave(path As String, str As String) As Boolean

	  applogput("try save ... " & path)
	  
		'新規
		for x As Integer = 0 to 5
			Try
				If mkworkdir(path) = False then
					Return False
				End If			
				Using sw As New System.IO.StreamWriter(path, False, System.Text.Encoding.GetEncoding("shift_jis"))
					'内容を書き込む
					sw.Write(str)
					'閉じる
				End Using
				applogput( "save ... " & path)
				return True
			Catch ex As Exception
        Debug.Print("write error. {0}",x)
        applogput("write error ... " & path & " " & ex.Message)
				System.Threading.Thread.Sleep(1000)
			End Try
		Next
		
		return False	
	End Function

	''' <summary>
	''' True when the path has no folder part (so it is relative to the current directory), or when
	''' its folder exists or was just created.
	''' </summary>
	public Function mkworkdir(path As String) As Boolean
	  dim dir As String = System.IO.Path.GetDirectoryName(path)
	  
	  if dir <> "" AndAlso IO.Directory.Exists(dir) = False Then
	    Try
	      System.IO.Directory.CreateDirectory(dir)
	      applogput(string.Format("{0} フォルダ作成 ok.",dir))
	    Catch ex As Exception
	      applogput(string.Format("{0} フォルダ作成 ng.",dir))
	      return False
	    End Try
	  End If

	  return true
	End Function
	
  ''' <summary>
  ''' Only "&amp;amp;" is turned back into "&amp;", e.g. "a=1&amp;amp;b=2" gives "a=1&amp;b=2".
  ''' </summary>
  public function unescape(str As string) As string
    str = Str.Replace("&amp;","&")
    return str
  End Function

  ''' <summary>
  ''' True as soon as any link element's HREF contains "ErrorPage".
  ''' </summary>
  public function errorPageCheck(doc As HtmlDocument) As Boolean
    Dim objNode As HtmlElement
    Dim link As string
    For Each objNode In doc.GetElementsByTagName("link")
      link = objNode.GetAttribute("HREF")
      If link.IndexOf("ErrorPage") > -1 Then
        Return True
      End If
    Next
    Return False
  End Function

End Module
