' Stand-in for the web engine of Mono's WebBrowser control, which loads this assembly (mono-webkit)
' when MONO_BROWSER_ENGINE=webkit. It renders nothing: it fetches a page over HTTP or file://, parses
' it with HtmlAgilityPack and answers the few calls that the control makes on the program's way.
' Visual Basic cannot implement IWebBrowser (its CreateNewWindow event returns a value), so the engine
' and the page's document, elements and element lists are remoting proxies that answer calls by name.

<WebKitProxy> Public Class WebBrowser
    Inherits ContextBoundObject
End Class

Public Class WebKitProxyAttribute
    Inherits ProxyAttribute

    Public Overrides Function CreateInstance(serverType As Type) As MarshalByRefObject
        Return New Node(Nothing, Nothing, Nothing).GetTransparentProxy()
    End Function
End Class

' The engine (its own Navigation), a page, an element (its own Owner: InvokeScript clicks it) or a list.
Public Class Node
    Inherits RealProxy
    Implements IRemotingTypeInfo

    Private ReadOnly Engine As Node
    Private ReadOnly Element As HtmlNode
    Private ReadOnly Address As Uri
    Private ReadOnly Handlers As New Dictionary(Of String, [Delegate])
    Private Items As List(Of Object)
    Private Page As Node
    Private Loading As Object

    Public Sub New(engine As Node, element As HtmlNode, address As Uri)
        MyBase.New(GetType(WebBrowser))
        Me.Engine = If(engine, Me)
        Me.Element = element
        Me.Address = address
    End Sub

    Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

    Public Function CanCastTo(fromType As Type, o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
        Return True
    End Function

    Public Overrides Function Invoke(msg As IMessage) As IMessage
        If TypeOf msg Is IConstructionCallMessage Then
            Return EnterpriseServicesHelper.CreateConstructionReturnMessage(msg, GetTransparentProxy())
        End If
        Dim c As IMethodCallMessage = msg
        Dim r As Object = Nothing
        Select Case c.MethodName
            Case "Load" : r = True
            Case "get_Navigation", "get_Owner" : r = GetTransparentProxy()
            Case "get_Document" : If Page IsNot Nothing Then r = Page.GetTransparentProxy()
            Case "Go" : If TypeOf c.Args(0) Is String Then Go(c.Args(0))
            Case "Stop" : Loading = Nothing
            Case "GetElementById" : r = Wrap(Element.OwnerDocument.GetElementbyId(c.Args(0)))
            Case "GetElementsByTagName"
                r = New Node(Engine, Nothing, Address) With {.Items = Element.Descendants(CStr(c.Args(0))).Select(Function(n) Wrap(n)).ToList()}.GetTransparentProxy()
            Case "GetEnumerator" : r = Items.GetEnumerator()
            Case "GetAttribute" : r = HtmlEntity.DeEntitize(Element.GetAttributeValue(c.Args(0), ""))
            Case "InvokeScript"
                Dim link = Element.AncestorsAndSelf("a").FirstOrDefault(Function(n) n.Attributes("href") IsNot Nothing)
                If link IsNot Nothing Then Engine.Go(New Uri(Address, HtmlEntity.DeEntitize(link.GetAttributeValue("href", ""))).AbsoluteUri)
            Case Else : If c.MethodName.StartsWith("add_") Then Handlers(c.MethodName.Substring(4)) = c.Args(0)
        End Select
        Return New ReturnMessage(r, Nothing, 0, Nothing, c)
    End Function

    Private Function Wrap(n As HtmlNode) As Object
        If n Is Nothing Then Return Nothing
        Return New Node(Engine, n, Address).GetTransparentProxy()
    End Function

    ' Loads in the background; the page shown stays until the new one has come, and Stop drops it.
    Private Async Sub Go(url As String)
        Dim ticket As New Object
        Dim html As String, address As Uri
        Loading = ticket
        Try
            address = New Uri(url)
            html = Await New WebClient With {.Encoding = Text.Encoding.UTF8}.DownloadStringTaskAsync(address)
        Catch
            Return
        End Try
        If Loading IsNot ticket Then Return
        Dim doc As New HtmlDocument()
        doc.LoadHtml(html)
        Handlers("LoadStarted").DynamicInvoke(GetTransparentProxy(), New LoadStartedEventArgs(url, ""))
        Page = New Node(Me, doc.DocumentNode, address)
        Handlers("LoadFinished").DynamicInvoke(GetTransparentProxy(), New LoadFinishedEventArgs(url))
    End Sub
End Class
