' 実行 (ReadLogFromI on the worker) and ReadLog against the board stand-in.
Public Class FetchTests
    ''' <summary>
    ''' The test expects twelve keys, but the board lists at most ten threads per list page (page 0
    ''' gives entries 0 to 9, page 1 gives 10 and 11), so the run must also fetch the later page.
    ''' </summary>
    <Fact>
    Public Sub RunSavesEveryPageOfThreadsByKeyWithoutIdOrPass()
        Dim folder As String = NewFolder()
        WithShownForm(
            Sub(form)
                FormFor("landanor", folder, form:=form)
                Dim formThread As Integer = Threading.Thread.CurrentThread.ManagedThreadId
                Dim changedOn As New List(Of Integer)
                ' Each handler records the thread that raised the change, so the check below fails
                ' if the worker sets the label or button itself.
                AddHandler form.StatusLabel.TextChanged, Sub() changedOn.Add(Threading.Thread.CurrentThread.ManagedThreadId)
                AddHandler form.Button1.EnabledChanged, Sub() changedOn.Add(Threading.Thread.CurrentThread.ManagedThreadId)
                Assert.Equal({"処理が終了しました"}, ClickRun(form))
                Assert.NotEmpty(changedOn)
                Assert.All(changedOn, Sub(id) Assert.Equal(formThread, id))
                Assert.True(form.Button1.Enabled)
                Assert.Equal(appname, form.StatusLabel.Text)
            End Sub)
        Assert.Equal(Enumerable.Range(1001, 12).Select(Function(k) k & ".html"), SavedFiles(folder))
        For Each saved As String In Directory.GetFiles(folder)
            Dim text As String = File.ReadAllText(saved, ShiftJis)
            ' The board writes the id and pass as hidden inputs into every thread page, so these
            ' checks pass only if the saved copy drops them.
            Assert.DoesNotContain(BoardId, text)
            Assert.DoesNotContain(BoardPass, text)
        Next
        Assert.Contains("<td width=""80%"">次回の会合</td>", File.ReadAllText(Path.Combine(folder, "1004.html"), ShiftJis))
    End Sub

    <Fact>
    Public Sub SaveByThreadNameReplacesCharactersThatFileNamesCannotHold()
        Dim folder As String = NewFolder()
        WithShownForm(
            Sub(form)
                FormFor("landanor", folder, form:=form)
                ' The title of thread 1003, 質問: A/B は? "C\D" * <E> | F, becomes the name below:
                ' each of : / ? " \ * < > | turns into an underscore, and spaces stay.
                form.CheckName.Checked = True
                ClickRun(form)
            End Sub)
        Dim files() As String = SavedFiles(folder)
        Assert.Equal(12, files.Length)
        Assert.Contains("質問_ A_B は_ _C_D_ _ _E_ _ F.html", files)
        Assert.Contains("次回の会合.html", files)
    End Sub

    <Fact>
    Public Sub ReadLogSavesTheThreadsOfItsListPage()
        Dim folder As String = NewFolder()
        Dim form As MainForm = FormFor("sen04", folder)
        Assert.Equal({"処理が終了しました"}, CloseDialogs(AddressOf form.ReadLog))
        Assert.Equal({"2001.html"}, SavedFiles(folder))
    End Sub

    <Theory>
    <InlineData("missing folder", "landanor", BoardPass, "フォルダが存在しません!!")>
    <InlineData("wrong pass", "landanor", "wrong", "処理が終了しました")>
    <InlineData("unknown room", "nosuchroom", BoardPass, "404")>
    Public Sub FailedRunsSaveNothing(failure As String, room As String, password As String, message As String)
        Dim folder As String = NewFolder()
        ' Deleting the fresh folder sets up the first case, and the check after the run shows that
        ' the run did not create it again.
        If failure = "missing folder" Then Directory.Delete(folder)
        ' Each failure must bring up exactly one message box. A wrong pass still ends normally,
        ' because the list page then holds no threads, and an unknown room makes the board answer
        ' 404.
        WithShownForm(Sub(form) Assert.Contains(message, Assert.Single(ClickRun(FormFor(room, folder, password, form)))))
        If failure = "missing folder" Then
            Assert.False(Directory.Exists(folder))
        Else
            Assert.Empty(SavedFiles(folder))
        End If
    End Sub
End Class
