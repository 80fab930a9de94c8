' Extends WebClient so that a settable CookieContainer is attached to each HTTP request it makes.
Imports System.Net

Public Class WebClientEx
    Inherits WebClient

    Private m_cookieContainer As CookieContainer

    Public Property CookieContainer() As CookieContainer
        Get
            Return m_cookieContainer
        End Get
        Set(value As CookieContainer)
            m_cookieContainer = value
        End Set
    End Property


    ''' <summary>
    ''' Non-HTTP requests pass through unchanged, and a Nothing container leaves HTTP requests
    ''' without one.
    ''' </summary>
    Protected Overloads Overrides Function GetWebRequest(uri As System.Uri) As WebRequest
        Dim request As WebRequest = MyBase.GetWebRequest(uri)
        If TypeOf request Is HttpWebRequest Then
            Dim httpRequest As HttpWebRequest = DirectCast(request, HttpWebRequest)
            httpRequest.CookieContainer = m_cookieContainer
        End If
        Return request

    End Function
End Class
