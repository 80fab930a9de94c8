' Dialog with an embedded browser where the user opens one of two fixed category pages and then
' writes the browser's cookie string to MainForm.sevenCookieFile. Saving always ends the dialog
' with OK, even when writing fails and the error is shown and logged; Cancel ends it without
' saving.
Partial Public Class loginForm_before
	Public Sub New()
		'
		' この呼び出しは、Windows フォーム デザイナで必要です。
		'
		InitializeComponent()
	End Sub
	
	Sub Adult1_btnClick(ByVal sender As Object, ByVal e As System.EventArgs)
		'アダルトカテゴリ１を開く
		Me.webBrowser1.Navigate("http://www.7netshopping.jp/dvd/adult/")
	End Sub
	Sub Adult2_btnClick(ByVal sender As Object, ByVal e As System.EventArgs)
		'アダルトカテゴリ２を開く
		Me.webBrowser1.Navigate("http://www.7netshopping.jp/books/books_other/")

	End Sub
	Sub Cmake_btnClick(ByVal sender As Object, ByVal e As System.EventArgs)
		'クッキー出力
        Try
            Dim cooks As String = webBrowser1.Document.Cookie.ToString
            If simplesave(MainForm.sevenCookieFile, cooks) Then
                applogput(String.Format("before write cookie ok. {0}", MainForm.sevenCookieFile))
            End If
        Catch ex As Exception
            MsgBox(String.Format("before cookie save error {0}", ex.Message))
            applogput(String.Format("before cookie save error {0}", ex.Message))
        End Try
		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub
	
	Sub Cancel_btnClick(ByVal sender As Object, ByVal e As System.EventArgs)
		'キャンセル
		Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
