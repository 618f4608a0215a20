''' <summary>
''' Walks an image gallery page by page in the embedded browser, saving one picture per page.
''' Button1 starts the walk. Each finished load downloads the image inside the imgLink element, then
''' clicks the matching image in nextImgLink, which starts the next load. The f5t timer, re-enabled
''' after each load, repeats that click once. Button2 stops both the browser and the timer.
''' </summary>
Public Class Form1
    Private ocutstr As String
    Private tcutstr As String
    Private cheshpass As String
    Private imgpass As String
    Private doc As HtmlElement
    Private imgs As HtmlElementCollection
    Private link As HtmlElement
    Private nextimg As HtmlElement
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If urltext.Text <> "" Then
            buffaweb.Navigate(urltext.Text)
        End If
    End Sub

    Private Sub buffaweb_DocumentComplete(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles buffaweb.DocumentCompleted
        Dim im As HtmlElement
        ' Turning the timer off here and back on at the end restarts its interval from the end of
        ' this handler.
        f5t.Enabled = False
        doc = buffaweb.Document.GetElementById("imgLink")
        If doc Is Nothing Then
        Else
            ' Only the last img's src is kept. With no img, imgpass keeps the previous page's
            ' value and that picture is fetched again.
            For Each im In doc.GetElementsByTagName("img")
                imgpass = im.GetAttribute("src")
            Next
            Me.Text = imgpass
            Try
                Dim fname As String = System.IO.Path.GetFileName(imgpass)
                Label1.Text = imgpass
                ' Saves under the startup folder's "gets" subfolder, overwriting any file of the same
                ' name, with a 1000 ms timeout and no progress dialog. A picture that can't be saved
                ' shows why in Label1, and the pages go on.
                My.Computer.Network.DownloadFile(imgpass, Application.StartupPath + "\gets\" + fname, "", "", False, 1000, True)
            Catch ex As Exception
                Label1.Text = ex.Message
            End Try
        End If
        doc = buffaweb.Document.GetElementById("nextImgLink")
        If doc IsNot Nothing Then
            For Each im In doc.GetElementsByTagName("img")
                ' Only an img with exactly this alt text is clicked, so a page without one ends
                ' the walk.
                If im.GetAttribute("alt") = "次へ" Then
                    im.InvokeMember("click")
                End If
            Next
        End If

        doc = buffaweb.Document.GetElementById("imgLink")
        f5t.Enabled = True

    End Sub

    Private Sub f5t_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles f5t.Tick
        Dim im As HtmlElement
        doc = buffaweb.Document.GetElementById("nextImgLink")
        If doc IsNot Nothing Then
            For Each im In doc.GetElementsByTagName("img")
                If im.GetAttribute("alt") = "次へ" Then
                    im.InvokeMember("click")
                End If
            Next
        End If
        ' The timer disables itself after one click, so it ticks at most once per page load.
        f5t.Enabled = False
        doc = buffaweb.Document.GetElementById("imgLink")

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Form1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' For example, a 1000x600 form gives a 925x350 browser, and the label fills the space from
        ' 10 px below it.
        buffaweb.Width = Me.Width - 75
        buffaweb.Height = Me.Height - 250
        Label1.Width = Me.Width - 100
        Label1.Top = buffaweb.Bottom + 10
        Label1.Height = Me.ClientSize.Height - Label1.Top - 10
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        buffaweb.Stop()
        f5t.Enabled = False
    End Sub

    Public Class NonDispBrowser
        Inherits WebBrowser
        Public Sub New()
            MyBase.New()
            ' Keeps script error dialogs from interrupting unattended page loads.
            ScriptErrorsSuppressed = True
        End Sub
    End Class
End Class
