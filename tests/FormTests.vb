' /batch, スレッド名で保存する, テキスト変換 and ブラウズ.
Public Class FormTests
    ''' <summary>
    ''' A copy of the program runs as its own process from a new folder, so the landanor.ini it
    ''' reads and writes sits beside that copy.
    ''' </summary>
    <Fact>
    Public Sub BatchFetchesSavesTheSettingsAndEnds()
        Dim programDir As String = NewFolder()
        Dim folder As String = NewFolder()
        For Each name As String In {"TorsaNix.exe", "TorsaNix.exe.config"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(programDir, name))
        Next
        Dim ini As String = Path.Combine(programDir, "landanor.ini")
        ' The ini has no logname line; the check at the end shows that the batch run writes the
        ' settings back with an empty logname.
        File.WriteAllText(ini, String.Join(vbLf, "[TORSANIX]", "savedir=" & folder, "id=" & BoardId, "pass=" & BoardPass,
                                           "landanor=landanor", "url=" & BaseUrl))
        Dim start As New ProcessStartInfo("mono", "TorsaNix.exe /batch") With {.WorkingDirectory = programDir, .UseShellExecute = False}
        Using program As Process = Process.Start(start)
            ' The wait is bounded, and the process is killed on timeout so that a batch run that
            ' hangs cannot outlive the test.
            Dim ended As Boolean = program.WaitForExit(60000)
            If Not ended Then program.Kill()
            Assert.True(ended, "the /batch run did not end by itself")
        End Using
        Assert.Equal(12, SavedFiles(folder).Length)
        Assert.Contains("logname=", File.ReadAllLines(ini))
    End Sub

    <Fact>
    Public Sub TheNameBoxSetsAndClearsLogname()
        Dim form As New MainForm
        form.CheckName.Checked = True
        ' setParam copies the box into the shared logname: "thread" when it is checked, empty when
        ' it is not. The form is never shown.
        form.setParam()
        Assert.Equal("thread", logname)
        form.CheckName.Checked = False
        form.setParam()
        Assert.Equal("", logname)
    End Sub

    <Fact>
    Public Sub Html2TxtWritesTitlePostsAndBodies()
        Dim folder As String = NewFolder()
        Dim form As MainForm = FormFor("landanor", folder)
        CloseDialogs(AddressOf form.ReadLog)
        Assert.Equal({"変換が終了しました"}, CloseDialogs(AddressOf form.Html2Txt))
        Dim nl As String = Environment.NewLine
        ' The title line carries the thread number and post count as [3:2]. The board's <BR>
        ' becomes CRLF whatever the platform newline is, and its &amp; &lt; &gt; come back as & <
        ' >.
        Dim expected As String = "[3:2] 質問: A/B は? ""C\D"" * <E> | F" & nl & nl &
            " 1 太郎 2026/01/03 10:00" & nl & "質問: A/B は? <重要>について書きます。" & vbCrLf & "よろしく。" & nl & nl & nl &
            " 2 花子 2026/01/03 12:30" & nl & "A & B <b>太字</b> > 引用" & nl & nl & nl
        Assert.Equal(expected, File.ReadAllText(Path.Combine(folder, "1003.txt"), ShiftJis))
        ' ReadLog saved 12 html pages, and Html2Txt wrote a .txt beside each one, which makes 24
        ' files.
        Assert.Equal(24, SavedFiles(folder).Length)
    End Sub

    <Fact>
    Public Sub CancelledBrowseKeepsTheFolder()
        WithShownForm(
            Sub(form)
                form.savedir.Text = "/tmp/kept-folder"
                ' The timer closes the folder dialog without a choice, so the text must stay
                ' unchanged.
                CloseDialogs(AddressOf form.filebtn.PerformClick)
                Assert.Equal("/tmp/kept-folder", form.savedir.Text)
            End Sub)
    End Sub
End Class
