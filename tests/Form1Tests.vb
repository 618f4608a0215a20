' Form1 as the program starts it, driven through its controls, on pages that each test serves on 127.0.0.1.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance serves its pages from its own random folder under the temp path, and
    ''' Dispose deletes the whole folder.
    ''' </summary>
    Private ReadOnly Site As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' The tests look for saved pictures here, and Dispose deletes only pic1 to pic3 from this
    ''' folder, so other files in it are left alone.
    ''' </summary>
    Private ReadOnly Gets As String = Path.Combine(Application.StartupPath, "gets")
    Private ReadOnly Server As New HttpListener()
    Private ReadOnly Root As String
    Private ReadOnly Form As Form1
    ''' <summary>
    ''' Serve delays the one request whose path, without its leading slash, equals this name;
    ''' Nothing delays none.
    ''' </summary>
    Private Slow As String

    Public Sub New()
        ' The stub engine's Async Go captures this context, so its work after Await runs on this
        ' thread when Pump calls DoEvents.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Directory.CreateDirectory(Site)
        Directory.CreateDirectory(Gets)
        ' Port 0 makes the system pick a free port. The listener is stopped at once so
        ' HttpListener can claim that port through the prefix.
        Dim free As New Sockets.TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Root = "http://127.0.0.1:" & CType(free.LocalEndpoint, IPEndPoint).Port & "/"
        free.Stop()
        Server.Prefixes.Add(Root)
        Server.Start()
        Tasks.Task.Run(AddressOf Serve)
        ' The program's own start: My.Application makes its main form.
        Dim app As Object = Activator.CreateInstance(GetType(Form1).Assembly.GetType("amebrodl_v2.My.MyApplication"), True)
        ' OnCreateMainForm and MainForm are non-public, so reflection calls the program's own
        ' start and then reads the form it made.
        Dim inside = BindingFlags.NonPublic Or BindingFlags.Instance
        app.GetType().GetMethod("OnCreateMainForm", inside).Invoke(app, Nothing)
        Form = app.GetType().GetProperty("MainForm", inside).GetValue(app)
        Form.Show()
    End Sub

    Private Sub Serve()
        Do
            Dim request = Server.GetContext()
            ' A request for "/p1.html" gives the name "p1.html" and the file Site\p1.html.
            Dim name = request.Request.Url.AbsolutePath.Substring(1), file = Path.Combine(Site, name)
            ' Requests are handled one at a time, so this two-second wait also holds back every
            ' request queued behind it.
            If name = Slow Then Thread.Sleep(2000)
            If IO.File.Exists(file) Then
                Dim data = IO.File.ReadAllBytes(file)
                request.Response.OutputStream.Write(data, 0, data.Length)
            Else
                ' Any file that was never written gets a 404, for example decoy.png.
                request.Response.StatusCode = 404
            End If
            request.Response.Close()
        Loop
    End Sub

    ' Writes page n, whose picture is pic<n>.png after a decoy, and whose "次へ" leads to nextPage.
    Private Function Page(n As Integer, nextPage As String) As String
        ' The picture is plain text rather than a real PNG, so a test can compare the saved file
        ' by its text.
        File.WriteAllText(Path.Combine(Site, "pic" & n & ".png"), "picture " & n)
        Dim html = "<div id=""imgLink""><img src=""" & Root & "decoy.png""><img src=""" & Root & "pic" & n & ".png""></div>"
        If nextPage IsNot Nothing Then
            ' The "次へ" link comes before the "前へ" link, and the "前へ" link always points back to
            ' p1.html.
            html &= "<div id=""nextImgLink""><a href=""" & nextPage & """><img alt=""次へ""></a><a href=""p1.html""><img alt=""前へ""></a></div>"
        End If
        File.WriteAllText(Path.Combine(Site, "p" & n & ".html"), html)
        ' In Page(1, Page(2, Nothing)) the inner call runs first, so page 2 exists and its URL is
        ' known before page 1 links to it.
        Return Root & "p" & n & ".html"
    End Function

    Private Function Saved(n As Integer) As String
        Return Path.Combine(Gets, "pic" & n & ".png")
    End Function

    Private Sub Go(url As String)
        Form.Controls("urltext").Text = url
        CType(Form.Controls("Button1"), Button).PerformClick()
        ' Waits up to ten seconds for the first page's picture to be saved.
        Pump(10, Function() File.Exists(Saved(1)))
    End Sub

    Private Sub Pump(seconds As Double, Optional done As Func(Of Boolean) = Nothing)
        Dim stopAt = Date.Now.AddSeconds(seconds)
        ' Stops at the deadline or as soon as done returns True; with no done it always runs the
        ' full time.
        Do While Date.Now < stopAt AndAlso Not (done IsNot Nothing AndAlso done())
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    <Fact>
    Public Sub StartShowsTheWindowWithItsResources()
        Assert.Equal("飴風呂", Form.Text)
        Assert.Equal("--", Form.Controls("Button1").Text)
        Assert.Equal("//", Form.Controls("Button2").Text)
        Assert.IsType(Of TextBox)(Form.Controls("urltext"))
        Assert.IsType(Of WebBrowser)(Form.Controls("buffaweb"))
        Assert.NotEmpty(Form.Controls("Label1").Text)
        Assert.Equal(New ComponentResourceManager(GetType(Form1)).GetString("Label1.Text"), Form.Controls("Label1").Text)
        Assert.Equal(1, Form.Icon.Width)
    End Sub

    <Fact>
    Public Sub ResizeLaysOutTheBrowserPaneAndTheLabel()
        Form.Size = New Size(400, 500)
        Dim pane = Form.Controls("buffaweb"), label = Form.Controls("Label1")
        Assert.Equal(New Size(325, 250), pane.Size)
        Assert.Equal(300, label.Width)
        Assert.Equal(pane.Bottom + 10, label.Top)
        Assert.Equal(Form.ClientSize.Height - label.Top - 10, label.Height)
    End Sub

    <Fact>
    Public Sub GoSavesTheLastPictureOfEveryPageAndPressesNext()
        Go(Page(1, Page(2, Page(3, Nothing))))
        Pump(10, Function() File.Exists(Saved(3)))
        For n = 1 To 3
            Assert.Equal("picture " & n, File.ReadAllText(Saved(n)))
        Next
        ' The decoy comes first in imgLink, so only the last picture of each page is saved.
        Assert.False(File.Exists(Path.Combine(Gets, "decoy.png")))
        Assert.Equal(Root & "pic3.png", Form.Text)
        Assert.Equal(Form.Text, Form.Controls("Label1").Text)
    End Sub

    <Fact>
    Public Sub GoGoesOnPastAPictureThatFailsToSave()
        ' Delaying pic1.png by two seconds makes its save fail, and the test expects the run to go
        ' on to page 2 anyway.
        Slow = "pic1.png"
        Go(Page(1, Page(2, Nothing)))
        Pump(10, Function() File.Exists(Saved(2)))
        Assert.False(File.Exists(Saved(1)))
        Assert.Equal("picture 2", File.ReadAllText(Saved(2)))
    End Sub

    <Fact>
    Public Sub GoWithAnEmptyBoxLoadsNothing()
        Go(Page(1, Nothing))
        Go("")
        ' An empty box must not replace the page already loaded.
        Assert.NotNull(CType(Form.Controls("buffaweb"), WebBrowser).Document)
    End Sub

    <Fact>
    Public Sub RetryPressesNextAgainAfter18Seconds()
        ' Page 2 is written only after page 1 links to it, so the first press of Next gets a 404.
        ' After 15 seconds nothing is saved yet, and the retry at 18 seconds finds the page.
        Go(Page(1, Root & "p2.html"))
        Page(2, Nothing)
        Pump(15)
        Assert.False(File.Exists(Saved(2)))
        Pump(10, Function() File.Exists(Saved(2)))
        Assert.True(File.Exists(Saved(2)))
    End Sub

    <Fact>
    Public Sub StopDropsThePendingLoadAndTheRetry()
        ' Page 2 is slowed so that Stop is pressed while it is still loading. Pumping for 21
        ' seconds then outlasts the 18-second retry.
        Slow = "p2.html"
        Go(Page(1, Page(2, Nothing)))
        CType(Form.Controls("Button2"), Button).PerformClick()
        Pump(21)
        Assert.True(File.Exists(Saved(1)))
        Assert.False(File.Exists(Saved(2)))
    End Sub

    <Fact>
    Public Sub NonDispBrowserSuppressesScriptErrors()
        Assert.True(New Form1.NonDispBrowser().ScriptErrorsSuppressed)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deleting the three saved pictures lets the next test's File.Exists checks start empty.
        Form.Dispose()
        Server.Close()
        Directory.Delete(Site, True)
        For n = 1 To 3
            File.Delete(Saved(n))
        Next
    End Sub
End Class
