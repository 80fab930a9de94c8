' The engine behind the stand-in for the web browser engine that Mono's WinForms WebBrowser loads
' when MONO_BROWSER_ENGINE=webkit (stubs/mono-webkit/WebBrowser.cs, the class it loads, takes
' everything from Engine). It renders nothing: it fetches each page over HTTP with the default
' proxy, keeps the cookies, and answers the few document calls the programs make. Members nothing
' calls throw NotSupportedException; where Visual Basic implements the interface, they are grouped
' by signature.

Public Class Engine
    Implements INavigation

    ''' <summary>
    ''' One jar for the whole process, as a browser keeps its cookies across pages and windows.
    ''' </summary>
    Friend Shared ReadOnly Cookies As New CookieContainer()

    Private owner As System.Windows.Forms.Control
    Private request As HttpWebRequest
    Private page As Page

    Public Event LoadStarted As LoadStartedEventHandler
    Public Event LoadCommited As LoadCommitedEventHandler
    Public Event LoadFinished As LoadFinishedEventHandler
    Public Event Alert As AlertEventHandler
    Public Event ContextMenuShown As ContextMenuEventHandler
    Public Event Focus As EventHandler
    Public Event NavigationRequested As NavigationRequestedEventHandler
    Public Event ProgressChanged As ProgressChangedEventHandler
    Public Event SecurityChanged As SecurityChangedEventHandler
    Public Event StatusChanged As StatusChangedEventHandler
    Public Event KeyDown As NodeEventHandler
    Public Event KeyPress As NodeEventHandler
    Public Event KeyUp As NodeEventHandler
    Public Event MouseClick As NodeEventHandler
    Public Event MouseDoubleClick As NodeEventHandler
    Public Event MouseDown As NodeEventHandler
    Public Event MouseEnter As NodeEventHandler
    Public Event MouseLeave As NodeEventHandler
    Public Event MouseMove As NodeEventHandler
    Public Event MouseUp As NodeEventHandler

    ''' <summary>
    ''' The events of a navigation go to the thread of the control that owns this handle.
    ''' </summary>
    Public Function Load(handle As IntPtr, width As Integer, height As Integer) As Boolean
        owner = System.Windows.Forms.Control.FromHandle(handle)
        ' Mono's WebBrowser.DocumentTitle stays "" until its Document getter has run for the page.
        ' WebBrowser's constructor calls this, so this handler runs before the form's own.
        Dim browser As System.Windows.Forms.WebBrowser = TryCast(owner, System.Windows.Forms.WebBrowser)
        If browser IsNot Nothing Then
            AddHandler browser.DocumentCompleted, Sub() browser.Document.ToString()
        End If
        Return True
    End Function

    Public ReadOnly Property Document As IDocument
        Get
            Return page
        End Get
    End Property

    Public ReadOnly Property Navigation As INavigation
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Starts the fetch and returns; LoadStarted, LoadCommited and LoadFinished come later through
    ''' the owner's message loop.
    ''' </summary>
    Public Sub Go(url As String) Implements INavigation.Go
        [Stop]()
        Dim req As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
        req.CookieContainer = Cookies
        request = req
        ThreadPool.QueueUserWorkItem(Sub(state) Fetched(req, Fetch(req)))
    End Sub

    Public Sub [Stop]() Implements INavigation.Stop
        If request IsNot Nothing Then
            request.Abort()
            request = Nothing
        End If
    End Sub

    ''' <summary>
    ''' An HTTP error gives the body the server sent; a failed connection gives an error page that,
    ''' like the IE control's, links ErrorPageTemplate.css.
    ''' </summary>
    Private Shared Function Fetch(req As HttpWebRequest) As String
        Try
            Try
                Return Read(req.GetResponse())
            Catch ex As WebException When ex.Response IsNot Nothing
                Return Read(ex.Response)
            End Try
        Catch ex As System.Exception
            Return "<html><head><title>Navigation canceled</title><link rel=""stylesheet"" href=""ErrorPageTemplate.css""></head><body>" &
                WebUtility.HtmlEncode(ex.Message) & "</body></html>"
        End Try
    End Function

    Private Shared Function Read(response As WebResponse) As String
        Using response
            Dim charset As Match = Regex.Match(response.ContentType, "charset=([\w-]+)", RegexOptions.IgnoreCase)
            Dim enc As Encoding = If(charset.Success, Encoding.GetEncoding(charset.Groups(1).Value), Encoding.UTF8)
            Using reader As New StreamReader(response.GetResponseStream(), enc)
                Return reader.ReadToEnd()
            End Using
        End Using
    End Function

    Private Sub Fetched(req As HttpWebRequest, html As String)
        owner.BeginInvoke(New Action(
            Sub()
                ' A navigation stopped or overtaken by another ends here.
                If req IsNot request Then
                    Return
                End If
                request = Nothing
                Dim url As String = req.Address.ToString()
                ' LoadStarted is raised only after the whole body has arrived, right before
                ' LoadCommited and LoadFinished. A real engine raises it when the load begins.
                RaiseEvent LoadStarted(Me, New LoadStartedEventArgs(url, ""))
                page = New Page(html, url)
                RaiseEvent LoadCommited(Me, New LoadCommitedEventArgs(url))
                RaiseEvent LoadFinished(Me, New LoadFinishedEventArgs(url))
            End Sub))
    End Sub

    ' Nothing is drawn, so showing, focusing and sizing have nothing to do.
    Public Sub Activate()
    End Sub

    Public Sub Deactivate()
    End Sub

    Public Sub FocusIn(focus As FocusOption)
    End Sub

    Public Sub FocusOut()
    End Sub

    Public Sub Resize(width As Integer, height As Integer)
    End Sub

    Public Sub Shutdown()
        [Stop]()
    End Sub

    Public Sub ExecuteScript(script As String)
        Throw New NotSupportedException()
    End Sub

    Public Sub Render(data As Byte())
        Throw New NotSupportedException()
    End Sub

    Public Sub Render(html As String)
        Throw New NotSupportedException()
    End Sub

    Public Sub Render(html As String, uri As String, contentType As String)
        Throw New NotSupportedException()
    End Sub

    Public ReadOnly Property Initialized As Boolean
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Property Offline As Boolean
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property

    Public ReadOnly Property Window As IWindow
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private ReadOnly Property NoFlag As Boolean Implements INavigation.CanGoBack, INavigation.CanGoForward
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private ReadOnly Property NoHistory As Integer Implements INavigation.HistoryCount
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    ''' <summary>
    ''' Back, Forward and the other history calls throw instead of moving, because no history is
    ''' kept.
    ''' </summary>
    Private Function NoMove() As Boolean Implements INavigation.Back, INavigation.Forward
        Throw New NotSupportedException()
    End Function

    Private Sub NoMove(index As Integer) Implements INavigation.Go
        Throw New NotSupportedException()
    End Sub

    Private Sub NoMove(index As Integer, relative As Boolean) Implements INavigation.Go
        Throw New NotSupportedException()
    End Sub

    Private Sub NoMove(url As String, flags As LoadFlags) Implements INavigation.Go
        Throw New NotSupportedException()
    End Sub

    Private Sub NoReload() Implements INavigation.Home, INavigation.Reload
        Throw New NotSupportedException()
    End Sub

    Private Sub NoReload(opt As ReloadOption) Implements INavigation.Reload
        Throw New NotSupportedException()
    End Sub
End Class

''' <summary>
''' The page as text, serving as its document and as its root element; GetElementsByTagName gives
''' each tag of that name as a Page of its own, whose GetAttribute reads the tag's attributes.
''' </summary>
Friend Class Page
    Implements IDocument, IElement

    Private ReadOnly html As String
    Private ReadOnly url As String

    Public Event NodeEvent As NodeEventHandler Implements INode.Click, INode.DoubleClick, INode.KeyDown, INode.KeyPress,
        INode.KeyUp, INode.MouseDown, INode.MouseEnter, INode.MouseLeave, INode.MouseMove, INode.MouseOver, INode.MouseUp,
        INode.OnBlur, INode.OnFocus
    Public Event LoadStopped As EventHandler Implements IDocument.LoadStopped

    Public Sub New(html As String, url As String)
        Me.html = html
        Me.url = url
    End Sub

    Public Property Title As String Implements IDocument.Title
        Get
            Dim m As Match = Regex.Match(html, "<title[^>]*>(.*?)</title>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Return WebUtility.HtmlDecode(m.Groups(1).Value.Trim())
        End Get
        Set(value As String)
            ' The setter throws, unlike document.title in a browser, which renames the page.
            Throw New NotSupportedException()
        End Set
    End Property

    ''' <summary>
    ''' What the site has set for this URL, as document.cookie gives it: "a=1; b=2".
    ''' </summary>
    Public Property Cookie As String Implements IDocument.Cookie
        Get
            Return Engine.Cookies.GetCookieHeader(New Uri(url))
        End Get
        Set(value As String)
            ' The setter throws, unlike document.cookie, which stores the cookie; cookies get into
            ' the shared jar only through responses to Go.
            Throw New NotSupportedException()
        End Set
    End Property

    Public ReadOnly Property DocumentElement As IElement Implements IDocument.DocumentElement
        Get
            Return Me
        End Get
    End Property

    Public Property OuterHTML As String Implements IElement.OuterHTML
        Get
            ' This is the text as fetched, not markup serialized from a parsed DOM, so nothing a
            ' script would have changed shows here.
            Return html
        End Get
        Set(value As String)
            Throw New NotSupportedException()
        End Set
    End Property

    Public Function GetElementsByTagName(name As String) As IElementCollection Implements IDocument.GetElementsByTagName, IElement.GetElementsByTagName
        Dim tags As New Elements()
        ' Only opening tags are matched, so each element found holds just its start tag, without
        ' content or children, unlike a DOM's getElementsByTagName. Its OuterHTML is that tag
        ' alone.
        For Each tag As Match In Regex.Matches(html, "<" & Regex.Escape(name) & "\b[^>]*>", RegexOptions.IgnoreCase)
            tags.Add(New Page(tag.Value, url))
        Next
        Return tags
    End Function

    ''' <summary>
    ''' The attribute's value in this page's first tag; "" when it has none.
    ''' </summary>
    Public Function GetAttribute(name As String) As String Implements IElement.GetAttribute
        Dim m As Match = Regex.Match(html, "^<[^>]*?\s" & Regex.Escape(name) & "\s*=\s*(""[^""]*""|'[^']*'|[^\s>]*)", RegexOptions.IgnoreCase)
        Return WebUtility.HtmlDecode(m.Groups(1).Value.Trim(""""c, "'"c))
    End Function

    ''' <summary>
    ''' There is no script engine: a script does nothing.
    ''' </summary>
    Public Function InvokeScript(script As String) As String Implements IDocument.InvokeScript
        Return Nothing
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean Implements INode.Equals
        Return MyBase.Equals(obj)
    End Function

    Public Overrides Function GetHashCode() As Integer Implements INode.GetHashCode, IDocument.GetHashCode, IElement.GetHashCode
        Return MyBase.GetHashCode()
    End Function

    Private Sub NoCall() Implements IElement.Blur, IElement.Focus
        Throw New NotSupportedException()
    End Sub

    Private Sub NoCall(text As String) Implements INode.FireEvent, IDocument.Write
        Throw New NotSupportedException()
    End Sub

    Private Sub NoCall(alignWithTop As Boolean) Implements IElement.ScrollIntoView
        Throw New NotSupportedException()
    End Sub

    Private Sub NoCall(name As String, value As String) Implements IElement.SetAttribute
        Throw New NotSupportedException()
    End Sub

    Private Sub NoHandler(eventName As String, handler As [Delegate]) Implements INode.AttachEventHandler, INode.DetachEventHandler
        Throw New NotSupportedException()
    End Sub

    Private Sub NoHandler(eventName As String, handler As EventHandler) Implements INode.AttachEventHandler, INode.DetachEventHandler
        Throw New NotSupportedException()
    End Sub

    Private Function NoNode(child As INode) As INode Implements INode.AppendChild, INode.RemoveChild
        Throw New NotSupportedException()
    End Function

    Private Function NoNode(newChild As INode, oldChild As INode) As INode Implements INode.InsertBefore, INode.ReplaceChild
        Throw New NotSupportedException()
    End Function

    Private Function NoElement(child As IElement) As IElement Implements IElement.AppendChild
        Throw New NotSupportedException()
    End Function

    Private Function NoElement(name As String) As IElement Implements IDocument.CreateElement, IDocument.GetElementById
        Throw New NotSupportedException()
    End Function

    Private Function NoElement(x As Integer, y As Integer) As IElement Implements IDocument.GetElement
        Throw New NotSupportedException()
    End Function

    Private Function NoAttribute(name As String) As IAttribute Implements IDocument.CreateAttribute
        Throw New NotSupportedException()
    End Function

    Private Function NoFlag(name As String) As Boolean Implements IElement.HasAttribute
        Throw New NotSupportedException()
    End Function

    Private ReadOnly Property NoText As String Implements INode.LocalName, IDocument.Domain, IDocument.Url, IElement.TagName
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private Property NoSetting As String Implements INode.Value, IDocument.ActiveLinkColor, IDocument.BackColor,
        IDocument.Background, IDocument.Charset, IDocument.ForeColor, IDocument.LinkColor, IDocument.VisitedLinkColor,
        IElement.InnerHTML, IElement.InnerText, IElement.OuterText, IElement.Style
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As String)
            Throw New NotSupportedException()
        End Set
    End Property

    Private Property NoSwitch As Boolean Implements IElement.Disabled
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property

    Private Property NoScroll As Integer Implements IElement.ScrollLeft, IElement.ScrollTop, IElement.TabIndex
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As Integer)
            Throw New NotSupportedException()
        End Set
    End Property

    Private ReadOnly Property NoSize As Integer Implements IElement.ClientHeight, IElement.ClientWidth, IElement.OffsetHeight,
        IElement.OffsetLeft, IElement.OffsetTop, IElement.OffsetWidth, IElement.ScrollHeight, IElement.ScrollWidth
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private ReadOnly Property NoNodes As INode Implements INode.FirstChild, INode.LastChild, INode.Next, INode.Parent, INode.Previous
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private ReadOnly Property NoElements As IElement Implements IDocument.Active, IDocument.Body, IElement.OffsetParent
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private ReadOnly Property NoCollection As IElementCollection Implements IDocument.Anchors, IDocument.Applets,
        IDocument.Forms, IDocument.Images, IDocument.Links, IElement.All, IElement.Children
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private ReadOnly Property NoPointer As IntPtr Implements INode.AccessibleObject
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private ReadOnly Property NoAttributes As IAttributeCollection Implements INode.Attributes
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private ReadOnly Property NoChildren As INodeList Implements INode.ChildNodes
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private ReadOnly Property NoOwner As IDocument Implements INode.Owner
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private ReadOnly Property NoType As NodeType Implements INode.Type
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private ReadOnly Property NoDocType As IDocumentType Implements IDocument.DocType
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private ReadOnly Property NoImplementation As IDOMImplementation Implements IDocument.Implementation
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private ReadOnly Property NoStylesheets As IStylesheetList Implements IDocument.Stylesheets
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private ReadOnly Property NoWindow As IWindow Implements IDocument.Window
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Private ReadOnly Property NoStream As Stream Implements IElement.ContentStream
        Get
            Throw New NotSupportedException()
        End Get
    End Property
End Class

''' <summary>
''' The tags GetElementsByTagName found, enumerated as a list.
''' </summary>
Friend Class Elements
    Inherits ArrayList
    Implements IElementCollection

    ''' <summary>
    ''' Indexing throws, unlike a DOM element collection, which returns the element at that
    ''' position; the tags can be reached only by enumerating the ArrayList.
    ''' </summary>
    Private Property NoElement(index As Integer) As IElement Implements IElementCollection.Item
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As IElement)
            Throw New NotSupportedException()
        End Set
    End Property

    Private Property NoNode(index As Integer) As INode Implements INodeList.Item
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As INode)
            Throw New NotSupportedException()
        End Set
    End Property

    Public Overrides Function GetHashCode() As Integer Implements IElementCollection.GetHashCode, INodeList.GetHashCode
        Return MyBase.GetHashCode()
    End Function
End Class
