' Stand-in for WebKit.NET's WebKitBrowser, which needs Windows' native WebKit: a plain Control that
' fetches the page over HTTP (default proxy) and renders nothing. It holds only the members that
' sd_mod_sv's MainForm and its designer use.

Public Class WebKitBrowser
    Inherits Control

    Private client As WebClient
    Private page As String = ""

    Public Property Url As Uri

    Public Event DocumentCompleted As WebBrowserDocumentCompletedEventHandler
    Public Event Navigated As WebBrowserNavigatedEventHandler
    Public Event Navigating As WebBrowserNavigatingEventHandler
    Public Event [Error](sender As Object, e As WebKitBrowserErrorEventArgs)
    Public Event DownloadBegin(sender As Object, e As FileDownloadBeginEventArgs)

    ''' <summary>
    ''' The text of the last page loaded, "" before any.
    ''' </summary>
    Public ReadOnly Property DocumentText As String
        Get
            Return page
        End Get
    End Property

    ''' <summary>
    ''' Starts the fetch and returns; the events come later through the message loop.
    ''' </summary>
    Public Sub Navigate(address As String)
        [Stop]()
        client = New WebClient()
        client.Encoding = System.Text.Encoding.UTF8
        AddHandler client.DownloadStringCompleted, AddressOf Loaded
        client.DownloadStringAsync(New Uri(address), New Uri(address))
    End Sub

    Public Sub [Stop]()
        If client IsNot Nothing Then
            RemoveHandler client.DownloadStringCompleted, AddressOf Loaded
            client.CancelAsync()
            client = Nothing
        End If
    End Sub

    Private Sub Loaded(sender As Object, e As DownloadStringCompletedEventArgs)
        BeginInvoke(New Action(
            Sub()
                If sender IsNot client Then
                    Return
                End If
                client = Nothing
                Dim html As String
                Dim failed As WebException = TryCast(e.Error, WebException)
                If e.Error Is Nothing Then
                    html = e.Result
                ElseIf failed IsNot Nothing AndAlso failed.Response IsNot Nothing Then
                    ' An HTTP error still completes, with the page the server sent; only a load
                    ' that fails raises Error.
                    Using reader As New IO.StreamReader(failed.Response.GetResponseStream(), System.Text.Encoding.UTF8)
                        html = reader.ReadToEnd()
                    End Using
                Else
                    RaiseEvent [Error](Me, New WebKitBrowserErrorEventArgs())
                    Return
                End If
                Url = CType(e.UserState, Uri)
                RaiseEvent Navigating(Me, New WebBrowserNavigatingEventArgs(Url, ""))
                page = html
                RaiseEvent Navigated(Me, New WebBrowserNavigatedEventArgs(Url))
                RaiseEvent DocumentCompleted(Me, New WebBrowserDocumentCompletedEventArgs(Url))
            End Sub))
    End Sub
End Class

Public Class WebKitBrowserErrorEventArgs
    Inherits EventArgs
End Class

Public Class FileDownloadBeginEventArgs
    Inherits EventArgs
End Class
