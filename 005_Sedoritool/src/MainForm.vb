''' <summary>
''' The main window: it opens the dialogs that make the cookie file sd_mod_com sends.
''' </summary>
Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The cookie file loginForm and loginForm_before write; sd_mod_com takes it as its 5th argument.
    ''' </summary>
    Public Shared sevenCookieFile As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\sedori_tool_module\sevencookie.txt"

    Private WithEvents loginbtn As New Button With {.Name = "loginbtn", .Text = "ログイン / アダルト許可", .Location = New Point(12, 12), .Size = New Size(236, 23)}
    Private WithEvents beforebtn As New Button With {.Name = "beforebtn", .Text = "事前ログインクッキー作成", .Location = New Point(12, 44), .Size = New Size(236, 23)}

    Public Sub New()
        Me.ClientSize = New Size(260, 79)
        Me.Controls.Add(loginbtn)
        Me.Controls.Add(beforebtn)
        Me.Text = "Sedori_tool"
    End Sub

    Sub LoginbtnClick(sender As Object, e As EventArgs) Handles loginbtn.Click
        Using f As New loginForm()
            f.seturl("http://www.7netshopping.jp/")
            f.ShowDialog(Me)
        End Using
    End Sub

    Sub BeforebtnClick(sender As Object, e As EventArgs) Handles beforebtn.Click
        Using f As New loginForm_before()
            f.ShowDialog(Me)
        End Using
    End Sub
End Class
