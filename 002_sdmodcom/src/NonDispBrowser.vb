''' <summary>
''' A WebBrowser that is never shown. NavigateAndWait navigates and pumps messages until the page is
''' complete or the timeout, given in seconds, runs out. NavigateError comes from the IE control's
''' own NavigateError event (DWebBrowserEvents2) on .NET; there is no COM under Mono, so there it
''' never fires.
''' </summary>
Public Class NonDispBrowser
    Inherits WebBrowser

    Private timeout As Integer
    Private completed As Boolean
    Private cookie As AxHost.ConnectionPointCookie

    Public Event NavigateError(sender As Object, e As WebBrowserNavigateErrorEventArgs)

    Public Sub New(timeout As Integer)
        Me.timeout = timeout
        Me.ScriptErrorsSuppressed = True
    End Sub

    ''' <summary>
    ''' True once DocumentCompleted came, False when the timeout ran out first.
    ''' </summary>
    Public Function NavigateAndWait(url As String) As Boolean
        completed = False
        Navigate(url)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do Until completed
            If sw.ElapsedMilliseconds > timeout * 1000 Then
                Return False
            End If
            Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Protected Overrides Sub OnDocumentCompleted(e As WebBrowserDocumentCompletedEventArgs)
        completed = True
        MyBase.OnDocumentCompleted(e)
    End Sub

    Protected Overrides Sub CreateSink()
        MyBase.CreateSink()
        cookie = New AxHost.ConnectionPointCookie(ActiveXInstance, New EventSink(Me), GetType(DWebBrowserEvents2))
    End Sub

    Protected Overrides Sub DetachSink()
        If cookie IsNot Nothing Then
            cookie.Disconnect()
            cookie = Nothing
        End If
        MyBase.DetachSink()
    End Sub

    Friend Sub OnNavigateError(e As WebBrowserNavigateErrorEventArgs)
        RaiseEvent NavigateError(Me, e)
    End Sub

    Private Class EventSink
        Inherits StandardOleMarshalObject
        Implements DWebBrowserEvents2

        Private owner As NonDispBrowser

        Public Sub New(owner As NonDispBrowser)
            Me.owner = owner
        End Sub

        Public Sub NavigateError(pDisp As Object, ByRef url As Object, ByRef frame As Object, ByRef statusCode As Object, ByRef cancel As Boolean) Implements DWebBrowserEvents2.NavigateError
            owner.OnNavigateError(New WebBrowserNavigateErrorEventArgs(CStr(url), CInt(statusCode)))
        End Sub
    End Class
End Class

<ComImport(), Guid("34A715A0-6587-11D0-924A-0020AFC7AC4D"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface DWebBrowserEvents2
    <DispId(271)>
    Sub NavigateError(<MarshalAs(UnmanagedType.IDispatch)> pDisp As Object, ByRef url As Object, ByRef frame As Object, ByRef statusCode As Object, ByRef cancel As Boolean)
End Interface

Public Class WebBrowserNavigateErrorEventArgs
    Inherits EventArgs

    Public ReadOnly Property Url As String
    Public ReadOnly Property StatusCode As Integer

    Public Sub New(url As String, statusCode As Integer)
        Me.Url = url
        Me.StatusCode = statusCode
    End Sub
End Class
