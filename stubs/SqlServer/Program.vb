' Stand-in for Microsoft SQL Server. SQL Server cannot be had on these machines, so this small server
' listens on 127.0.0.1:1433 (or --port N), speaks enough of the TDS protocol for the framework's
' System.Data.SqlClient, and runs each statement in PostgreSQL (connection string in SQLSTANDIN_PG or
' --pg "..."), translating the T-SQL the suite sends. Started by scripts/db-up.sh.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Sub Main(args As String())
        Dim port = 1433
        Dim pg = Environment.GetEnvironmentVariable("SQLSTANDIN_PG")
        Dim i = 0
        While i < args.Length
            Select Case args(i)
                Case "--port" : port = Integer.Parse(args(i + 1)) : i += 1
                Case "--pg" : pg = args(i + 1) : i += 1
            End Select
            i += 1
        End While
        If String.IsNullOrEmpty(pg) Then
            Console.Error.WriteLine("SQL Server stand-in: give the PostgreSQL connection string in SQLSTANDIN_PG or --pg.")
            Environment.Exit(2)
        End If
        Catalog.ConnectionString = pg
        Catalog.Setup()
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim session As New TdsSession(client)
            Dim th As New Thread(AddressOf session.Run) With {.IsBackground = True}
            th.Start()
        Loop
    End Sub
End Module
