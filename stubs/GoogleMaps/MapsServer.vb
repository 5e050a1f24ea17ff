' Stand-in for the Google Maps site, which can't be had here: /maps searches places.tsv (name, category,
' address) beside it and answers with the search box and the names, ten a page, as Form1 reads them.
' Start: GoogleMaps.exe PORT (listens on 127.0.0.1).
Public Module MapsServer

    Private Const PAGE_SIZE As Integer = 10

    Public Sub Main(args As String())
        Start(Integer.Parse(args(0)))
        Console.WriteLine("Google Maps stand-in: http://127.0.0.1:" & args(0) & "/maps")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Function Start(port As Integer) As HttpListener
        Dim places = File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "places.tsv"), Encoding.UTF8).
                     Select(Function(l) l.Split(ControlChars.Tab)).ToArray
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim worker As New Threading.Thread(Sub()
                                             While listener.IsListening
                                                 Dim context = listener.GetContext()
                                                 Answer(context, places)
                                             End While
                                         End Sub) With {.IsBackground = True}
        worker.Start()
        Return listener
    End Function

    Private Sub Answer(context As HttpListenerContext, places As String()())
        Dim query = QueryValues(context.Request.RawUrl)
        Dim q = If(query.ContainsKey("q"), query("q"), "")
        Dim html As New StringBuilder("<html><body><form action=""/maps"" method=""get""><input id=""q"" name=""q"" value=""" & WebUtility.HtmlEncode(q) & """></form>")
        If context.Request.Url.AbsolutePath <> "/maps" Then
            context.Response.StatusCode = 404
        ElseIf q <> "" Then
            Dim words = q.Split({" "c, "　"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim found = places.Where(Function(p) words.All(Function(w) p.Any(Function(field) field.Contains(w)))).ToList
            Dim start = If(query.ContainsKey("start"), Integer.Parse(query("start")), 0)
            For Each place In found.Skip(start).Take(PAGE_SIZE)
                html.Append("<div class=""name lname"">" & WebUtility.HtmlEncode(place(0)) & "</div>")
            Next
            If start + PAGE_SIZE < found.Count Then
                html.Append("<a href=""/maps?q=" & Uri.EscapeDataString(q) & "&amp;start=" & (start + PAGE_SIZE) & """>次へ</a>")
            End If
        End If
        Dim bytes = Encoding.UTF8.GetBytes(html.Append("</body></html>").ToString)
        context.Response.ContentType = "text/html; charset=utf-8"
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    ' The query string of a URL: names and values, URL-decoded (+ is a space).
    Private Function QueryValues(rawUrl As String) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)
        Dim mark = rawUrl.IndexOf("?"c)
        If mark < 0 Then Return values
        For Each pair In rawUrl.Substring(mark + 1).Split("&"c)
            Dim parts = pair.Split({"="c}, 2)
            values(Uri.UnescapeDataString(parts(0))) = If(parts.Length > 1, Uri.UnescapeDataString(parts(1).Replace("+", " ")), "")
        Next
        Return values
    End Function
End Module
