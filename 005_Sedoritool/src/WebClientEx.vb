' Extends WebClient so that each HTTP request it creates uses the CookieContainer held in the
' property, keeping cookies across calls on one instance.
Imports System
Imports System.Net

''' <summary>
''' WebClient を継承して CookieContainer を保持
''' </summary>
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
    ''' Non-HTTP requests pass through unchanged. While the property is Nothing, HTTP requests get
    ''' no container.
    ''' </summary>
    Protected Overrides Function GetWebRequest(uri As Uri) As WebRequest
        Dim request As WebRequest = MyBase.GetWebRequest(uri)
        If TypeOf request Is HttpWebRequest Then
            Dim httpRequest As HttpWebRequest = CType(request, HttpWebRequest)
            httpRequest.CookieContainer = m_cookieContainer
        End If
        Return request
    End Function
End Class
