' Dialog that loads the URL passed to seturl in an embedded browser and saves the browser's cookie
' string to MainForm.sevenCookieFile when OK is pressed. DocumentCompleted picks the action for
' each page; on a confirmation page or top page it starts the timer. TimerTick counts down and
' then calls adultAgree, which runs the page script and presses OK. Cancel closes without saving.
Partial Public Class loginForm
	Private countdown As Integer = 10	'自動処理の残秒数
	Private adultAgreeFlg As Boolean = False	'アダルト許可のフラグ
	
	Public Sub New()
        '
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        '
        InitializeComponent()
	End Sub
	Public Sub seturl(ByVal url As String)
		Me.webBrowser1.Navigate(url)
	End Sub
	Sub OkbtnClick(ByVal sender As Object, ByVal e As System.EventArgs)
		'「継続」ボタンが押された時の処理
        Try
            ' The dialog still ends with OK after the catch, so DialogResult does not show whether
            ' the file was written.
            Dim cooks As String = webBrowser1.Document.Cookie.ToString
            If simplesave(MainForm.sevenCookieFile, cooks) Then
                applogput(String.Format("write cookie ok. {0}", MainForm.sevenCookieFile))
            End If
        Catch ex As Exception
            MsgBox(String.Format("cookie save error {0}", ex.Message))
            applogput(String.Format("cookie save error {0}", ex.Message))
        End Try
		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub
	
	Sub CancelbtnClick(ByVal sender As Object, ByVal e As System.EventArgs)
		'「許可しない」ボタンが押された時の処理
		Me.DialogResult = DialogResult.Cancel
		Me.Close()
	End Sub
	
	Sub WebBrowser1DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
		'ドキュメント完了イベント
		If Me.adultAgreeFlg Then
			'アダルトカテゴリー許可ボタンを押した後なら継続ボタンを押す
			Me.okbtn.PerformClick()
		ElseIf webBrowser1.DocumentTitle.IndexOf("ログイン") > -1 Then
			'ログイン画面
		ElseIf webBrowser1.DocumentText.IndexOf("adultAgree") > -1 Then
			'アダルトカテゴリー許可画面なら自動許可処理を行う
			adultAgreeCount()
		ElseIf webBrowser1.DocumentTitle.IndexOf("セブンネットショッピング") > -1 Then
			'TOPページなら自動許可処理を行う
			countdown = 5
			adultAgreeCount()
		End If
	End Sub
	Public sub adultAgreeCount()
		Me.timer.Enabled = True
	End sub
	Public sub adultAgree()
		Me.adultAgreeFlg = True
		' The flag is set before the script runs, so any page load the script causes also goes to
		' the OK path.
		webBrowser1.Document.InvokeScript("adultAgree")
		'アダルト許可後継続ボタンが押されたとみなす
		Me.okbtn.PerformClick()
	End sub
	Sub TimerTick(ByVal sender As Object, ByVal e As System.EventArgs)
		'自動処理タイマー
		If Me.countDown <= 0 Then
			'countdown 0になったら自動続行
			timer.Enabled = False
			adultAgree
		End If
		'残秒数表示
		Me.autolbl.Text = String.Format("自動で許可します...{0} 秒後", countDown)
		' The label shows the value before the decrement, so starting from 10 the label reads 10
		' down to 1. On the next tick, at 0, adultAgree runs.
		countdown -=1
	End Sub
End Class
