' Stand-in for Internet Explorer's WebBrowser control, which can't be had here: it loads a page with
' an HTTP GET, shows its text, and hands it to Form1 as the mshtml DOM (mshtml.vb).

Namespace BrowserStandIn

    Public Class WebBrowser
        Inherits TextBox

        Public Const OWN_USER_AGENT As String = "Mozilla/5.0 (Windows NT 10.0; WOW64; Trident/7.0; rv:11.0) like Gecko"

        ' Every request goes to this base address instead when it is set (path and query kept).
        Public Const BASE_VARIABLE As String = "BROWSER_STANDIN_BASE"

        ' The user agent of the requests that follow; WebUtil.SetUserAgent switches it.
        Public Shared UserAgent As String = OWN_USER_AGENT

        Public Event DocumentCompleted As WebBrowserDocumentCompletedEventHandler

        Public Property ScriptErrorsSuppressed As Boolean
        Public ReadOnly Property Url As Uri
        Public ReadOnly Property Document As HtmlDocument

        ' Counts the loads; a page whose load is no longer the latest (or was stopped) is dropped.
        Private loadNumber As Integer

        Public Sub New()
            Multiline = True
            [ReadOnly] = True
            ScrollBars = ScrollBars.Vertical
        End Sub

        ' The page arrives later, on the thread of the control, as Internet Explorer's does.
        Public Sub Navigate(address As Uri)
            _Url = address
            Dim number = Interlocked.Increment(loadNumber)
            Dim agent = UserAgent
            ThreadPool.QueueUserWorkItem(Sub(state)
                                             Dim html = Fetch(address, agent)
                                             Try
                                                 BeginInvoke(New Action(Sub() Complete(number, address, html)))
                                             Catch ex As InvalidOperationException
                                                 ' The window has closed meanwhile: the page is dropped.
                                             End Try
                                         End Sub)
        End Sub

        Public Sub [Stop]()
            Interlocked.Increment(loadNumber)
        End Sub

        Public Shadows Sub Refresh()
            If Url IsNot Nothing Then Navigate(Url)
        End Sub

        Private Shared Function Fetch(address As Uri, agent As String) As String
            Try
                Dim base = Environment.GetEnvironmentVariable(BASE_VARIABLE)
                Dim target = If(String.IsNullOrEmpty(base), address, New Uri(New Uri(base), address.PathAndQuery))
                Using client As New WebClient
                    client.Encoding = System.Text.Encoding.UTF8
                    client.Headers(HttpRequestHeader.UserAgent) = agent
                    Return client.DownloadString(target)
                End Using
            Catch ex As Exception
                Return "<html><body><h1>このページは表示できません</h1><p>" & WebUtility.HtmlEncode(ex.Message) & "</p></body></html>"
            End Try
        End Function

        Private Sub Complete(number As Integer, address As Uri, html As String)
            If number <> loadNumber OrElse IsDisposed Then Exit Sub
            Dim page As New mshtml.HTMLDocument(Me, address, html)
            _Document = New HtmlDocument(page)
            Dim body = page.body
            Text = If(body Is Nothing, "", body.innerText)
            RaiseEvent DocumentCompleted(Me, New WebBrowserDocumentCompletedEventArgs(address))
        End Sub
    End Class

    Public Class HtmlDocument
        Public ReadOnly Property DomDocument As mshtml.HTMLDocument

        Friend Sub New(page As mshtml.HTMLDocument)
            _DomDocument = page
        End Sub
    End Class
End Namespace
