Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Shared by the tests: the board stand-in (stubs/bbs) on a free loopback port, fresh save folders,
' and a closer for the message boxes and dialogs that the program brings up.
Friend Module TestBoard
    Public Const BoardId As String = "user1"
    ' Holds the characters that a form post has to escape.
    Public Const BoardPass As String = "se&c=r+t%"
    Public ReadOnly BaseUrl As String = StartBoard()
    Public ReadOnly IniPath As String = Path.Combine(Application.StartupPath, "landanor.ini")
    Public ReadOnly ShiftJis As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")

    Private Function StartBoard() As String
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Dim board As New BbsStub.Board(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "board.txt"), BoardId, BoardPass)
        board.Start(port)
        Return "http://127.0.0.1:" & port & "/cgi-bin/"
    End Function

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "torsanix-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ' Fills the fields of form (a new one, not shown, if none is given) as a user would before a click.
    Public Function FormFor(room As String, folder As String, Optional password As String = BoardPass,
                            Optional form As MainForm = Nothing) As MainForm
        If form Is Nothing Then form = New MainForm
        form.BaseURL.Text = BaseUrl
        form.LANDANORNo.Text = room
        form.ID.Text = BoardId
        form.pass.Text = password
        form.savedir.Text = folder
        form.setParam()
        Return form
    End Function

    ' Shows a MainForm as the program does and runs test on it, then closes it: closing writes
    ' landanor.ini (which also ends libodbcinst's cache of the file's reads), and the file is removed.
    Public Sub WithShownForm(test As Action(Of MainForm))
        Dim form As New MainForm
        Try
            form.Show()
            test(form)
        Finally
            form.Close()
            File.Delete(IniPath)
        End Try
    End Sub

    ' Runs action while a timer on this thread closes every other form it opens; returns the
    ' texts of the message boxes.
    Public Function CloseDialogs(action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim boxType As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.MessageBox+MessageBoxForm")
        Dim textField As FieldInfo = boxType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick,
                Sub()
                    For Each open As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                        If TypeOf open Is MainForm Then Continue For
                        If boxType.IsInstanceOfType(open) Then texts.Add(CStr(textField.GetValue(open)))
                        open.Close()
                    Next
                End Sub
            closer.Start()
            action()
        End Using
        Return texts
    End Function

    ' Clicks 実行 on a shown form and waits for the worker's run, closing the dialogs it brings up;
    ' returns their texts.
    Public Function ClickRun(form As MainForm) As List(Of String)
        Return CloseDialogs(
            Sub()
                form.Button1.PerformClick()
                Do While form.BackgroundWorker1.IsBusy
                    Application.DoEvents()
                Loop
            End Sub)
    End Function

    Public Function SavedFiles(folder As String) As String()
        Return Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
    End Function
End Module
