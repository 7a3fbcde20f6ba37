' Stands in for SQL Server: a small server that speaks SQL Server's TDS protocol (as System.Data.SqlClient
' uses it) and runs the statements on a SQLite database file through Microsoft.Data.Sqlite.
'
' Usage: dotnet SqlServer.dll --port 14330 --db /tmp/badges.db --user renrovo --password secret --database RenroVo
' It listens on 127.0.0.1 only, serves each connection on its own thread and runs until killed.
' Once ready it prints "listening on 127.0.0.1:PORT".
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program

    Sub Main(args As String())
        Dim opts As New Dictionary(Of String, String)
        For i = 0 To args.Length - 2 Step 2
            opts(args(i).TrimStart("-"c).ToLowerInvariant()) = args(i + 1)
        Next
        For Each name In {"port", "db", "user", "password", "database"}
            If Not opts.ContainsKey(name) Then
                Console.Error.WriteLine("usage: SqlServer --port N --db FILE --user NAME --password PWD --database NAME")
                Environment.Exit(2)
            End If
        Next

        Dim listener As New TcpListener(IPAddress.Loopback, CInt(opts("port")))
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & opts("port"))
        Do
            Dim session As New TdsSession(listener.AcceptTcpClient(), opts("db"), opts("user"), opts("password"), opts("database"))
            Dim worker As New Thread(AddressOf session.Run) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

End Module
