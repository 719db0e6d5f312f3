' Stand-in for SQL Server, speaking TDS on loopback over SQLite.
'
' Usage: mono SqlServer.exe [-port N] [-data DIR]
'   -port N    TCP port on 127.0.0.1 and ::1 (default 1433, so "data source=localhost" reaches it).
'   -data DIR  folder of databases (default: the "data" folder in stubs/SqlServer, found as three
'              levels above bin/Debug/net48 when schema.sql is there; otherwise "data" beside the exe).
' A database is one SQLite file <name>.db in the data folder, matched without case. FenbeNex.db is
' made from schema.sql on start when missing. "master" (or no catalog) is master.db if present,
' else an empty in-memory database. Any user and password are accepted.
Module Program
    Public DataDir As String
    Private nextSpid As Integer = 51

    Function Main(args As String()) As Integer
        Dim exeDir = AppDomain.CurrentDomain.BaseDirectory
        Dim home = Path.GetFullPath(Path.Combine(exeDir, "..", "..", ".."))
        If Not File.Exists(Path.Combine(home, "schema.sql")) Then home = exeDir
        Dim port = 1433
        DataDir = Path.Combine(home, "data")
        Dim i = 0
        While i < args.Length - 1
            If args(i).ToLowerInvariant() = "-port" Then port = Integer.Parse(args(i + 1)) : i += 1
            If args(i).ToLowerInvariant() = "-data" Then DataDir = Path.GetFullPath(args(i + 1)) : i += 1
            i += 1
        End While
        Directory.CreateDirectory(DataDir)
        If FindDatabase("FenbeNex") Is Nothing Then
            Using c As New SqliteConnection("Data Source=" & Path.Combine(DataDir, "FenbeNex.db") & ";Version=3")
                c.Open()
                Using cmd As New SqliteCommand(File.ReadAllText(Path.Combine(home, "schema.sql")), c)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Console.WriteLine("Created FenbeNex.db from schema.sql")
        End If
        Dim started = 0
        For Each addr In {IPAddress.Loopback, IPAddress.IPv6Loopback}
            Try
                Dim l As New TcpListener(addr, port)
                l.Start()
                Dim t As New Thread(Sub() AcceptLoop(l))
                t.Start()
                started += 1
            Catch ex As Exception
                Console.Error.WriteLine("Cannot listen on " & addr.ToString() & ":" & port & ": " & ex.Message)
            End Try
        Next
        If started = 0 Then Return 1
        Console.WriteLine("SQL Server stand-in listening on port " & port & ", data in " & DataDir)
        Return 0
    End Function

    ' Returns the path of <name>.db in the data folder, matched without case, or Nothing.
    Function FindDatabase(name As String) As String
        For Each f In Directory.GetFiles(DataDir, "*.db")
            If String.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase) Then Return f
        Next
        Return Nothing
    End Function

    Private Sub AcceptLoop(l As TcpListener)
        While True
            Dim client = l.AcceptTcpClient()
            Dim s As New Session(client, Interlocked.Increment(nextSpid))
            Dim t As New Thread(AddressOf s.Run)
            t.IsBackground = True
            t.Start()
        End While
    End Sub
End Module
