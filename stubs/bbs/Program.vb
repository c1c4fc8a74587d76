' Starts the board server stand-in (Board.vb): mono BbsStub.exe PORT ID PASS [DATAFILE]
Module Program
    Sub Main(args As String())
        Dim dataFile As String = If(args.Length > 3, args(3), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "board.txt"))
        Dim board As New Board(dataFile, args(1), args(2))
        board.Start(Integer.Parse(args(0)))
        Console.WriteLine("Board stand-in on http://127.0.0.1:" & args(0) & "/cgi-bin/")
        System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite)
    End Sub
End Module
