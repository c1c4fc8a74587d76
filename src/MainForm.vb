' Downloads a board's thread logs into a chosen folder as HTML files, one file per thread, and can
' then turn those HTML files into plain-text files. Settings pass between the form's controls and
' shared variables held elsewhere: getParam copies the variables into the controls and setParam
' copies them back. The download and conversion code reads only the variables, so setParam runs
' before each of them. The download runs on BackgroundWorker1 and reaches the status label through
' Invoke. A /batch argument starts it at load and ends the program when it finishes, and every
' page and file is read and written as Shift_JIS.
Imports System.Net
Imports System.Text
Imports System.IO
Imports System.Text.RegularExpressions

Public Class MainForm
    Dim bbsReq As HttpWebRequest
    Dim bbsRes As HttpWebResponse
    Dim URLi As String
    Dim URL As String
    ''' <summary>
    ''' One encoding is shared by every server response, every saved HTML file and every converted
    ''' text file, so changing it changes all three together.
    ''' </summary>
    Dim enc As Encoding = Encoding.GetEncoding("Shift_JIS")

    ''' <summary>
    ''' Holds the latest downloaded thread page between reading it from the response and writing it
    ''' to disk.
    ''' </summary>
    Dim urltext As String
    ''' <summary>
    ''' True only when started with /batch; it suppresses the download's completion message and
    ''' makes the worker close the program afterwards.
    ''' </summary>
    Dim batch As Boolean = False
    Dim running As Boolean = False

    ''' <summary>
    ''' Fills the controls from the shared settings; when logname is anything other than "thread"
    ''' the check box keeps whatever state it already had.
    ''' </summary>
    Public Sub getParam()
        ID.Text = userid
        pass.Text = userpass
        savedir.Text = userfolder
        LANDANORNo.Text = landanor
        BaseURL.Text = userurl
        StatusLabel.Text = appname

        If logname = "thread" Then
            CheckName.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Reverse of getParam; logname always ends up as exactly "thread" or an empty string, which
    ''' are the two cases the download code tests.
    ''' </summary>
    Public Sub setParam()
        userid = ID.Text
        userpass = pass.Text
        userfolder = savedir.Text
        landanor = LANDANORNo.Text
        userurl = BaseURL.Text
        If CheckName.Checked Then
            logname = "thread"
        Else
            logname = ""
        End If
    End Sub

    ''' <summary>
    ''' Walks the listing one page at a time through i-mybbs.cgi, posting id, pass and a page
    ''' number. For each thread found it posts a read request with that thread's key to mybbs.cgi
    ''' and saves the reply. The Do loop ends after the first page that yields no thread, so there
    ''' is one listing request more than the number of pages that had threads.
    ''' </summary>
    Public Sub ReadLogFromI()
        Try
            Dim fname As String

            Dim page As Integer = 0
            Dim count As Integer = 0
            ' A missing folder ends the run before any request is sent; Exit Try jumps past the
            ' block to the status reset.
            If Directory.Exists(userfolder) = False Then
                MsgBox("フォルダが存在しません!!")
                Exit Try
            End If
            Invoke(New MethodInvoker(Sub() StatusLabel.Text = "LOGスレッド 取得中..."))
            ' userurl and landanor are joined exactly as they stand, with nothing inserted between
            ' them or before the script name.
            URLi = userurl + landanor + "/i-mybbs.cgi"

            URL = userurl + landanor + "/mybbs.cgi"

            Do

                'iモード i-mybbs.cgi
                bbsReq = DirectCast(WebRequest.Create(URLi), HttpWebRequest)
                bbsReq.Referer = URL
                bbsReq.Method = "post"
                bbsReq.ContentType = "application/x-www-form-urlencoded"

                ' page is incremented after param is built, so the first request asks for page 0,
                ' the next for page 1, and so on.
                Dim param As String = "id=" + WebUtility.UrlEncode(userid) + "&pass=" + WebUtility.UrlEncode(userpass) + "&page=" & page
                page += 1

                ' UrlEncode leaves only ASCII: a non-ASCII character in the id or pass is sent as UTF-8.
                Dim postDataBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(param)

                bbsReq.ContentLength = postDataBytes.Length

                Dim reqStream As Stream = bbsReq.GetRequestStream()
                reqStream.Write(postDataBytes, 0, postDataBytes.Length)
                reqStream.Close()

                bbsRes = DirectCast(bbsReq.GetResponse(), HttpWebResponse)
                reqStream = bbsRes.GetResponseStream()

                Dim sr As New StreamReader(reqStream, enc)

                'スレッド・リストの取得
                Dim txt0 As String = sr.ReadToEnd()
                sr.Close()
                reqStream.Close()

                'ファイル名に使用できない文字の置換用
                Dim pattern As String = "[" & "\|\<\>\\\/""\:\*\?" & "]"

                'スレッドのHTML取得
                Dim regex1 As New Regex("input type=hidden name=key value=""(\d+)""", RegexOptions.Compiled)
                'スレッドのタイトル取得
                Dim regex2 As New Regex("input type=submit value=""(\d+) \: (.*) \(\d+\)""", RegexOptions.Compiled)
                'スレッド一覧の解析
                Dim rmb As Match = regex1.Match(txt0)
                ' The two patterns are matched separately and advanced together, so the nth key is
                ' paired with the nth title; the loop stops as soon as either runs out.
                Dim rmb2 As Match = regex2.Match(txt0)

                ' Reset for each page; it both caps the inner loop and tells the Do loop whether
                ' this page produced any thread.
                count = 0
                ' With count checked before it is incremented, count takes the values 0 through 10
                ' on entry, so at most 11 threads are fetched per listing page.
                While rmb.Success And rmb2.Success And count <= 10
                    count += 1
                    bbsReq = DirectCast(WebRequest.Create(URL), HttpWebRequest)
                    bbsReq.Referer = URL
                    bbsReq.Method = "post"
                    bbsReq.ContentType = "application/x-www-form-urlencoded"

                    param = "id=" + WebUtility.UrlEncode(userid) + "&pass=" + WebUtility.UrlEncode(userpass) + "&mode=read&key=" + rmb.Groups(1).Value
                    postDataBytes = System.Text.Encoding.ASCII.GetBytes(param)

                    bbsReq.ContentLength = postDataBytes.Length

                    reqStream = bbsReq.GetRequestStream()
                    reqStream.Write(postDataBytes, 0, postDataBytes.Length)
                    reqStream.Close()

                    bbsRes = DirectCast(bbsReq.GetResponse(), HttpWebResponse)
                    reqStream = bbsRes.GetResponseStream()

                    sr = New StreamReader(reqStream, enc)

                    urltext = sr.ReadToEnd()
                    sr.Close()
                    reqStream.Close()
                    ' Empties the values after name=id value and name=pass value in the saved
                    ' page. Because .+ runs to the last > on the line, everything from that = to
                    ' the line's last > is cut, leaving for example name=id value=>.
                    urltext = Regex.Replace(urltext, "(name\=id value|name\=pass value)\=.+\>", "$1=>")

                    'ファイル名に使用できない文字の置換
                    If logname = "thread" Then
                        ' The pattern's character class covers | < > \ / " : * ?, and each of
                        ' those characters becomes an underscore. For example, the title a/b?
                        ' gives the file a_b_.html, and a title that is empty falls back to the
                        ' numeric key.
                        fname = Regex.Replace(rmb2.Groups(2).Value, pattern, "_")
                        If fname.Length = 0 Then
                            fname = rmb.Groups(1).Value
                        End If
                    Else
                        fname = rmb.Groups(1).Value
                    End If
                    ' The writer opens with append False, so an existing file of the same name is
                    ' overwritten; two threads whose cleaned titles are equal leave only the later
                    ' page.
                    fname = fname & ".html"

                    'ファイル名の表示
                    Invoke(New MethodInvoker(Sub() StatusLabel.Text = "LOGスレッド #" + rmb2.Groups(1).Value + " " + rmb2.Groups(2).Value + " 書き込み中..."))

                    'テキスト・ファイルを新規作成
                    Dim fs As New StreamWriter(Path.Combine(userfolder, fname), False, enc)
                    '内容をファイルにする
                    fs.Write(urltext)

                    '閉じないと書き込めずに残りません。
                    fs.Close()

                    ' Both matches advance only after the write, which keeps the key/title pairing
                    ' in step.
                    rmb = rmb.NextMatch()
                    rmb2 = rmb2.NextMatch()
                End While

            Loop While count <> 0

            ' A batch run ends without this message, but errors are still shown by the Catch.
            If batch = False Then
                MsgBox("処理が終了しました")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        ' Runs after success, after an error and after the missing-folder exit alike, restoring
        ' the idle status text.
        Invoke(New MethodInvoker(Sub() StatusLabel.Text = appname))
    End Sub

    ''' <summary>
    ''' Converts each .html file in the folder into a .txt file with the same base name, using a
    ''' line-by-line state machine. State 1 waits for the title row, 2 for a poster row, 3 for that
    ''' poster's message, and 4 ignores the rest of the file. States 2 and 3 alternate, so each
    ''' poster line is followed by its message text.
    ''' </summary>
    Public Sub Html2Txt()
        Try
            Dim txtFile() As String = Directory.GetFiles(userfolder, "*.html")
            Dim fname As String = ""
            For i As Integer = 0 To txtFile.Length - 1
                fname = Path.GetFileNameWithoutExtension(txtFile(i)) + ".txt"

                ' Both sides use enc; an existing .txt of the same name is overwritten.
                Using buff As StreamReader = New StreamReader(txtFile(i), enc)
                    Using fs As New StreamWriter(Path.Combine(userfolder, fname), False, enc)
                        Dim status As Integer = 1
                        While buff.Peek >= 0
                            Dim line As String = buff.ReadLine()
                            Dim reg As String
                            Dim regc As Regex
                            Dim m0 As Match
                            Select Case status
                                Case 1
                                    'タイトル行
                                    '<td width="10%"> <a name="20"></a>[046]</td><td width="80%">スレッドタイトル</td>
                                    reg = "^\<td width=""10%"">\<a name=""\d+""\>\</a\>(\[\d+\:\d+\])\</td\>\<td width=""80%""\>(.*)\</td\>"
                                    ' The title row must match from the start of the line; the
                                    ' output is the bracketed number pair and the title, such as
                                    ' [12:34] Title, followed by a blank line.
                                    regc = New Regex(reg)
                                    m0 = regc.Match(line)
                                    If m0.Success Then
                                        status = 2
                                        fs.WriteLine(m0.Groups(1).Value + " " + m0.Groups(2).Value)
                                        fs.WriteLine()
                                    End If
                                Case 2
                                    'ユーザー行
                                    reg = "(\d+).+ class=""bbs""\>\<font.+\>(.+)\</font\>\</a\> (.+)\</td\>"
                                    ' Groups give the leading number, the text inside the font tag
                                    ' and the text after </a>, written on one line after a single
                                    ' leading space.
                                    regc = New Regex(reg)
                                    m0 = regc.Match(line)
                                    If m0.Success Then
                                        status = 3
                                        fs.WriteLine(" " + m0.Groups(1).Value + " " + m0.Groups(2).Value + " " + m0.Groups(3).Value)
                                    End If
                                Case 3
                                    'スレッド本文
                                    reg = "class=""msg""\>(.*)\</td\>"
                                    regc = New Regex(reg)
                                    m0 = regc.Match(line)
                                    If m0.Success Then
                                        ' The message is unfolded: <BR> becomes a line break,
                                        ' links become their inner text and five entities are
                                        ' decoded. &amp; is replaced after &lt; and &gt;, so a
                                        ' body holding &amp;lt; comes out as &lt; rather than <.
                                        status = 2
                                        '本文の置換
                                        line = Regex.Replace(m0.Groups(1).Value, "\<BR\>", vbCrLf, RegexOptions.IgnoreCase)
                                        'URLを採用
                                        line = Regex.Replace(line, "\<a href=.+\>(.+)\</a\>", "$1", RegexOptions.IgnoreCase)
                                        '文字実態参照
                                        line = Regex.Replace(line, "&gt;", ">", RegexOptions.IgnoreCase)
                                        line = Regex.Replace(line, "&lt;", "<", RegexOptions.IgnoreCase)
                                        line = Regex.Replace(line, "&amp;", "&", RegexOptions.IgnoreCase)
                                        line = Regex.Replace(line, "&quot;", """", RegexOptions.IgnoreCase)
                                        line = Regex.Replace(line, "&nbsp;", " ", RegexOptions.IgnoreCase)
                                        fs.WriteLine(line)
                                        fs.WriteLine()
                                        fs.WriteLine()
                                    Else
                                        ' Checked only while a message is awaited, so a </table>
                                        ' line met in state 2 does not end the thread.
                                        If Regex.IsMatch(line, "\</table\>") Then
                                            status = 4
                                        End If
                                    End If
                            End Select
                        End While
                    End Using
                End Using
            Next
            ' Shown whether or not any .html file was found and converted.
            MsgBox("変換が終了しました")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Fetches the whole listing from mybbs.cgi in one post, with no page number, and saves every
    ''' thread it matches with no per-page cap. Unlike ReadLogFromI, it writes StatusLabel directly
    ''' rather than through Invoke.
    ''' </summary>
    Public Sub ReadLog()
        Try
            Dim fname As String

            If Directory.Exists(userfolder) = False Then
                MsgBox("フォルダが存在しません!!")
                Exit Try

            End If
            StatusLabel.Text = "LOGスレッド 取得中..."

            'mybbs.cgiのパスを作成
            URL = userurl + landanor + "/mybbs.cgi"

            bbsReq = DirectCast(WebRequest.Create(URL), HttpWebRequest)
            bbsReq.Referer = URL
            bbsReq.Method = "post"
            bbsReq.ContentType = "application/x-www-form-urlencoded"

            'パラメータとしてid:passを指定"id=xxxx&pass=ooo"
            Dim param As String = "id=" + WebUtility.UrlEncode(userid) + "&pass=" + WebUtility.UrlEncode(userpass)

            Dim postDataBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(param)

            bbsReq.ContentLength = postDataBytes.Length

            Dim reqStream As Stream = bbsReq.GetRequestStream()
            reqStream.Write(postDataBytes, 0, postDataBytes.Length)
            reqStream.Close()

            '応答データを受け取る Streamを取得
            bbsRes = DirectCast(bbsReq.GetResponse(), HttpWebResponse)
            reqStream = bbsRes.GetResponseStream()

            '文字コードを指定して、受信する
            Dim sr As New StreamReader(reqStream, enc)

            'スレッド・リストの取得
            Dim txt0 As String = sr.ReadToEnd()
            sr.Close()
            reqStream.Close()

            'ファイル名に使用できない文字の置換用
            Dim pattern As String = "[" & "\|\<\>\\\/""\:\*\?" & "]"

            ' Group 1 is the key sent with mode=read, group 2 the displayed thread number and
            ' group 3 the title. The alternation accepts either an anchor link or a plain " : " in
            ' front of the title.
            Dim regex As New Regex("javascript:viewThread\('(\d+)'\)"" class=""bbs""\>(\d+)\</a\>(?:\s\:\s\<a href=""#\d+"" class=""bbs""\>\s*|\s\:\s+)(.*) \(\d+\)\</a\>", RegexOptions.Compiled)
            'スレッド一覧の解析
            Dim rmb As Match = regex.Match(txt0)
            Dim count As Integer = 1
            While rmb.Success
                bbsReq = DirectCast(WebRequest.Create(URL), HttpWebRequest)
                bbsReq.Referer = URL
                bbsReq.Method = "post"
                bbsReq.ContentType = "application/x-www-form-urlencoded"

                param = "id=" & WebUtility.UrlEncode(userid) & "&pass=" & WebUtility.UrlEncode(userpass) & "&mode=read&key=" & rmb.Groups(1).Value
                postDataBytes = System.Text.Encoding.ASCII.GetBytes(param)

                bbsReq.ContentLength = postDataBytes.Length

                reqStream = bbsReq.GetRequestStream()
                reqStream.Write(postDataBytes, 0, postDataBytes.Length)
                reqStream.Close()

                bbsRes = DirectCast(bbsReq.GetResponse(), HttpWebResponse)
                reqStream = bbsRes.GetResponseStream()

                sr = New StreamReader(reqStream, enc)

                urltext = sr.ReadToEnd()
                sr.Close()
                reqStream.Close()

                'id,passの削除
                urltext = Regex.Replace(urltext, "(name\=id value|name\=pass value)\=.+\>", "$1=>")

                'ファイル名に使用できない文字の置換
                If logname = "thread" Then
                    ' As in the paged download, an empty cleaned title falls back to the key; the
                    ' title here comes from group 3.
                    fname = Regex.Replace(rmb.Groups(3).Value, pattern, "_")
                    If fname.Length = 0 Then
                        fname = rmb.Groups(1).Value
                    End If
                Else
                    fname = rmb.Groups(1).Value
                End If
                fname = fname & ".html"
                'ファイル名の表示
                StatusLabel.Text = "LOGスレッド #" & rmb.Groups(2).Value & " " & rmb.Groups(3).Value & " 書き込み中..."

                'テキスト・ファイルを新規作成
                Dim fs As New StreamWriter(Path.Combine(userfolder, fname), False, enc)
                '内容をファイルにする
                fs.Write(urltext)

                '閉じないと書き込めずに残りません。
                fs.Close()

                rmb = rmb.NextMatch()
                count += 1
            End While
            If batch = False Then
                MsgBox("処理が終了しました")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        StatusLabel.Text = appname
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim arg As String

        ' Only an argument equal to /batch, ignoring case, switches on batch mode.
        For Each arg In My.Application.CommandLineArgs
            If arg.ToLower = "/batch" Then
                batch = True
            End If
        Next
        ' ReadIni runs before getParam, which then fills the controls from the shared settings.
        ReadIni()

        getParam()
        If batch Then
            ' In batch mode the values just shown are copied straight back, so the worker starts
            ' with them and no user input is needed.
            setParam()
            BackgroundWorker1.RunWorkerAsync()
        End If
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        '設定の保存
        setParam()
        WriteIni()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        'スレッドタイトルの取得/スレッドログの取得
        setParam()
        ' The worker reads only the shared settings, which is why setParam is called just before
        ' it starts.
        BackgroundWorker1.RunWorkerAsync()
    End Sub

    Private Sub filebtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles filebtn.Click
        'ログファイルの保存先ブラウズ
        FolderBrowserDialog1.SelectedPath = savedir.Text
        ' The dialog's result is not checked; the text box takes whatever SelectedPath holds
        ' afterwards.
        FolderBrowserDialog1.ShowDialog()
        savedir.Text = FolderBrowserDialog1.SelectedPath
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        running = True
        ' This is a static, process-wide setting, so cross-thread checks stay off for every
        ' control until ReadLogFromI returns.
        Control.CheckForIllegalCrossThreadCalls = False
        Invoke(New MethodInvoker(Sub() Button1.Enabled = False))

        ' ReadLogFromI catches its own exceptions, so the button is re-enabled and the flags are
        ' reset after every run.
        ReadLogFromI()

        running = False

        Invoke(New MethodInvoker(Sub() Button1.Enabled = True))
        Control.CheckForIllegalCrossThreadCalls = True

        If batch = True Then
            ' Ends the program after a batch run, on the form's own thread; closing the form still
            ' saves the settings.
            Invoke(New MethodInvoker(AddressOf Application.Exit))
        End If
    End Sub

    Private Sub ToTextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToTextButton.Click
        setParam()
        ' Runs on the form's thread, so the form does not respond until every file has been
        ' converted.
        Html2Txt()
    End Sub
End Class
