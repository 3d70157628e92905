' Stand-in for Microsoft SQL Server (the database under Comarch Optima), part 3 of 3:
' the listener. Usage: SqlServer --port 14330 [--pg-host 127.0.0.1] [--pg-port 55432] [--db-dir db] [--log]
' Each client connection gets a Session and its own PostgreSQL connection (one PostgreSQL
' database per SQL Server database, named in lower case).
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Sub Main(args As String())
        AppContext.SetSwitch("Npgsql.EnableSqlRewriting", False)
        Dim port = 14330
        Dim dbDir As String = Nothing
        For i = 0 To args.Length - 1
            Select Case args(i)
                Case "--port" : i += 1 : port = CInt(args(i))
                Case "--pg-host" : i += 1 : Session.PgHost = args(i)
                Case "--pg-port" : i += 1 : Session.PgPort = CInt(args(i))
                Case "--db-dir" : i += 1 : dbDir = args(i)
                Case "--log" : Session.LogSql = True
            End Select
        Next
        Session.LoadSpellings(dbDir)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}, PostgreSQL at {Session.PgHost}:{Session.PgPort}")
        Dim spid = 51
        Do
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim s As New Session(client, spid)
            spid = If(spid >= 32000, 51, spid + 1)
            Dim th As New Thread(AddressOf s.Run) With {.IsBackground = True}
            th.Start()
        Loop
    End Sub
End Module
