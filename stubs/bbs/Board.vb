' The board server stand-in: a small replacement for the web board's CGI pages that TorsaNix reads.
' Not the real board. It serves the rooms, threads and posts of a plain data file (board.txt beside
' it) on 127.0.0.1, checks the id and pass given at its start and answers in Shift_JIS.
'   mono BbsStub.exe PORT ID PASS [DATAFILE]
' Base URL http://127.0.0.1:PORT/cgi-bin/ ; a room is the path segment before i-mybbs.cgi or mybbs.cgi.
Public Class Board
    Public Class Post
        Public Name As String
        Public PostDate As String
        Public Body As String
    End Class

    Public Class Thread
        Public Key As String
        Public Title As String
        Public Posts As New List(Of Post)
    End Class

    Const PageSize As Integer = 10
    Shared ReadOnly enc As Encoding = Encoding.GetEncoding("Shift_JIS")
    ReadOnly rooms As New Dictionary(Of String, List(Of Thread))
    ReadOnly id As String
    ReadOnly pass As String
    ReadOnly listener As New HttpListener

    ' Data file: tab-separated lines "room NAME", "thread KEY TITLE" and "post NAME DATE BODY",
    ' where \n in BODY is a line break. Lines starting with # are comments.
    Public Sub New(dataFile As String, id As String, pass As String)
        Me.id = id
        Me.pass = pass
        Dim threads As List(Of Thread) = Nothing
        For Each line As String In File.ReadAllLines(dataFile, Encoding.UTF8)
            Dim f() As String = line.Split(ControlChars.Tab)
            Select Case f(0)
                Case "room"
                    threads = New List(Of Thread)
                    rooms(f(1)) = threads
                Case "thread"
                    threads.Add(New Thread With {.Key = f(1), .Title = f(2)})
                Case "post"
                    threads(threads.Count - 1).Posts.Add(New Post With {.Name = f(1), .PostDate = f(2), .Body = f(3).Replace("\n", vbLf)})
            End Select
        Next
    End Sub

    Public Sub Start(port As Integer)
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        listener.BeginGetContext(AddressOf OnRequest, Nothing)
    End Sub

    Private Sub OnRequest(ar As IAsyncResult)
        Dim context As HttpListenerContext
        Try
            context = listener.EndGetContext(ar)
            listener.BeginGetContext(AddressOf OnRequest, Nothing)
        Catch ex As Exception
            Return ' stopped
        End Try
        Dim status As Integer = 200
        Dim page As String = Answer(context.Request, status)
        Dim bytes() As Byte = enc.GetBytes(page)
        context.Response.StatusCode = status
        context.Response.ContentType = "text/html; charset=Shift_JIS"
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    Private Function Answer(request As HttpListenerRequest, ByRef status As Integer) As String
        Dim segments() As String = request.Url.AbsolutePath.Trim("/"c).Split("/"c)
        Dim form As Dictionary(Of String, String) = ReadForm(request)
        Dim threads As List(Of Thread) = Nothing
        If segments.Length < 2 OrElse Not rooms.TryGetValue(segments(segments.Length - 2), threads) Then
            status = 404
            Return "<html><body>Not Found</body></html>"
        End If
        Dim loggedIn As Boolean = Value(form, "id") = id AndAlso Value(form, "pass") = pass
        Dim html As New StringBuilder("<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=Shift_JIS""></head><body>" & vbLf)
        Select Case segments(segments.Length - 1)
            Case "i-mybbs.cgi"
                Dim pageNo As Integer = 0
                Integer.TryParse(Value(form, "page"), pageNo)
                html.Append("<form method=post action=""mybbs.cgi"">" & vbLf)
                If loggedIn Then
                    For n As Integer = pageNo * PageSize To Math.Min(threads.Count, (pageNo + 1) * PageSize) - 1
                        Dim t As Thread = threads(n)
                        html.Append("<input type=hidden name=key value=""" & t.Key & """>" & vbLf)
                        html.Append("<input type=submit value=""" & (n + 1) & " : " & t.Title & " (" & t.Posts.Count & ")"">" & vbLf)
                    Next
                End If
                html.Append("</form>" & vbLf)
            Case "mybbs.cgi"
                If Not loggedIn Then
                    html.Append("IDまたはパスワードが違います" & vbLf)
                ElseIf form.ContainsKey("key") Then
                    Dim n As Integer = threads.FindIndex(Function(t) t.Key = form("key"))
                    If n < 0 Then
                        status = 404
                        Return "<html><body>Not Found</body></html>"
                    End If
                    AppendThread(html, threads(n), n + 1)
                Else
                    For n As Integer = 0 To threads.Count - 1
                        html.Append("<a href=""javascript:viewThread('" & threads(n).Key & "')"" class=""bbs"">" & (n + 1) & "</a> : <a href=""#" & (n + 1) & """ class=""bbs"">" & threads(n).Title & " (" & threads(n).Posts.Count & ")</a><br>" & vbLf)
                    Next
                End If
            Case Else
                status = 404
                Return "<html><body>Not Found</body></html>"
        End Select
        Return html.Append("</body></html>" & vbLf).ToString()
    End Function

    Private Sub AppendThread(html As StringBuilder, t As Thread, num As Integer)
        html.Append("<form method=post action=""mybbs.cgi"">" & vbLf)
        html.Append("<input type=hidden name=id value=" & id & ">" & vbLf)
        html.Append("<input type=hidden name=pass value=" & pass & ">" & vbLf)
        html.Append("</form>" & vbLf & "<table>" & vbLf)
        html.Append("<td width=""10%""><a name=""" & num & """></a>[" & num & ":" & t.Posts.Count & "]</td><td width=""80%"">" & t.Title & "</td>" & vbLf)
        For p As Integer = 0 To t.Posts.Count - 1
            Dim post As Post = t.Posts(p)
            html.Append("<tr><td>" & (p + 1) & " : <a href=""#"" class=""bbs""><font color=""#008000"">" & Escape(post.Name) & "</font></a> " & post.PostDate & "</td></tr>" & vbLf)
            html.Append("<tr><td class=""msg"">" & Escape(post.Body).Replace(vbLf, "<BR>") & "</td></tr>" & vbLf)
        Next
        html.Append("</table>" & vbLf)
    End Sub

    Private Shared Function Escape(text As String) As String
        Return text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
    End Function

    Private Shared Function Value(form As Dictionary(Of String, String), name As String) As String
        Return If(form.ContainsKey(name), form(name), "")
    End Function

    ' The client posts application/x-www-form-urlencoded ASCII.
    Private Shared Function ReadForm(request As HttpListenerRequest) As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        Dim body As String
        Using reader As New StreamReader(request.InputStream, Encoding.ASCII)
            body = reader.ReadToEnd()
        End Using
        For Each pair As String In body.Split("&"c)
            Dim kv() As String = pair.Split(New Char() {"="c}, 2)
            If kv.Length = 2 Then form(Uri.UnescapeDataString(kv(0).Replace("+", " "))) = Uri.UnescapeDataString(kv(1).Replace("+", " "))
        Next
        Return form
    End Function
End Class
