' Stand-in for Microsoft SQL Server, for running and testing the suite where no SQL Server can be
' had. A TDS server on 127.0.0.1 that keeps each database as one SQLite file (Mono.Data.Sqlite) in a
' data folder, and answers only what the suite sends: its SQL login, SQL batches, sp_executesql,
' MARS, the catalog queries of the setup wizard and the T-SQL of its scripts and repositories.
'
' Usage: mono SqlServerStandIn.exe <port> <dataFolder> <login> <password> [<parentProcessId>]
'   port 0 picks a free port. The first line written is "Listening on 127.0.0.1,<port>".
'   With a parent process id, the stand-in ends when that process ends.
Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Mono.Data.Sqlite

Module Program
    Function Main(args As String()) As Integer
        If args.Length < 4 Then
            Console.Error.WriteLine("Usage: mono SqlServerStandIn.exe <port> <dataFolder> <login> <password> [<parentProcessId>]")
            Return 2
        End If
        SqliteFunction.RegisterFunction(GetType(DatabaseFunction))
        Dim catalog As New DatabaseCatalog(args(1))
        DatabaseCatalog.Current = catalog
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0), CultureInfo.InvariantCulture))
        listener.Start()
        Console.WriteLine("Listening on 127.0.0.1," & DirectCast(listener.LocalEndpoint, IPEndPoint).Port.ToString(CultureInfo.InvariantCulture))
        Console.Out.Flush()
        If args.Length > 4 Then WatchParent(Integer.Parse(args(4), CultureInfo.InvariantCulture))
        Do
            Dim client = listener.AcceptTcpClient()
            Dim connection As New TdsConnection(client, catalog, args(2), args(3))
            Dim worker As New Thread(AddressOf connection.Run) With {.IsBackground = True}
            worker.Start()
        Loop
    End Function

    Private Sub WatchParent(parentId As Integer)
        Dim watcher As New Thread(Sub()
                                      Do
                                          Thread.Sleep(1000)
                                          Try
                                              If Process.GetProcessById(parentId).HasExited Then Exit Do
                                          Catch ex As ArgumentException
                                              Exit Do
                                          End Try
                                      Loop
                                      Environment.Exit(0)
                                  End Sub) With {.IsBackground = True}
        watcher.Start()
    End Sub
End Module
