' Stand-in for SQL Server, speaking TDS on loopback over SQLite: one client connection.
' Handles PRELOGIN (no TLS), LOGIN7, SQL batches and attention; answers with TDS 7.4 tokens.
Class Session
    Private ReadOnly client As TcpClient
    Private ReadOnly net As NetworkStream
    Private ReadOnly spid As Integer
    Private packetSize As Integer = 4096
    Private packetId As Byte = 1
    Private db As SqliteConnection
    ' SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, case/kana/width insensitive, sort id 52.
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub New(c As TcpClient, id As Integer)
        client = c : net = c.GetStream() : spid = id
    End Sub

    Sub Run()
        Try
            Dim type As Byte
            Dim msg = ReadMessage(type)
            While msg IsNot Nothing
                Select Case type
                    ' The PRELOGIN reply says encryption is not supported, so the connection never
                    ' switches to TLS. SQL Server offers encryption and can require it.
                    Case &H12 : Send(PreloginReply())
                    Case &H10 : If Not Login(msg) Then Exit While
                    Case &H1 : Send(Query.Run(db, BatchText(msg)))
                    ' Attention is answered with its DONE at once. There is nothing to cancel,
                    ' because a batch has finished before the next message is read. SQL Server
                    ' would stop a running batch.
                    Case &H6
                        Dim t As New TokenWriter()
                        t.Done(&H20, 0, 0)
                        Send(t.ToArray())
                    ' RPC requests and every other message type get error 50000. SQL Server runs
                    ' RPC requests, which carry stored procedure calls and parameterised commands.
                    Case Else
                        Dim t As New TokenWriter()
                        t.ErrorToken(50000, 1, 16, "The SQL Server stand-in does not handle TDS message type " & type & ".")
                        t.Done(&H2, 0, 0)
                        Send(t.ToArray())
                End Select
                msg = ReadMessage(type)
            End While
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As Exception
            Console.Error.WriteLine("Session " & spid & ": " & ex.ToString())
        Finally
            If db IsNot Nothing Then db.Dispose()
            client.Close()
        End Try
    End Sub

    ' Reads packets up to the one marked end-of-message; returns the joined payload, or Nothing at EOF.
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim ms As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadExact(header, 8) Then Return Nothing
            type = header(0)
            Dim len = (CInt(header(2)) << 8) Or header(3)
            Dim body(len - 9) As Byte
            If Not ReadExact(body, len - 8) Then Return Nothing
            ms.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return ms.ToArray()
    End Function

    Private Function ReadExact(buf As Byte(), count As Integer) As Boolean
        Dim got = 0
        While got < count
            Dim n = net.Read(buf, got, count - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ' Sends a reply (packet type 4), split into packets of the negotiated size.
    Private Sub Send(data As Byte())
        Dim pos = 0
        Do
            Dim n = Math.Min(packetSize - 8, data.Length - pos)
            Dim last = (pos + n = data.Length)
            Dim header As Byte() = {4, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF),
                                    CByte(spid >> 8), CByte(spid And &HFF), packetId, 0}
            packetId = CByte((packetId + 1) And &HFF)
            net.Write(header, 0, 8)
            net.Write(data, pos, n)
            pos += n
        Loop While pos < data.Length
        net.Flush()
    End Sub

    ' PRELOGIN answer: VERSION 16.0.1000, ENCRYPTION NOT_SUP, INSTOPT ok, THREADID, MARS off.
    Private Shared Function PreloginReply() As Byte()
        Dim values As Byte()() = {New Byte() {16, 0, 3, &HE8, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim ms As New MemoryStream()
        Dim offset = values.Length * 5 + 1
        For k = 0 To values.Length - 1
            ms.Write(New Byte() {CByte(k), CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(values(k).Length)}, 0, 5)
            offset += values(k).Length
        Next
        ms.WriteByte(&HFF)
        For Each v In values
            ms.Write(v, 0, v.Length)
        Next
        Return ms.ToArray()
    End Function

    ' LOGIN7: any user and password; the catalog picks the SQLite file. Returns False when refused
    ' (SqlClient then retries once after 10 s, as it does with SQL Server, since 4060 is transient).
    Private Function Login(p As Byte()) As Boolean
        Dim field = Function(at As Integer) Encoding.Unicode.GetString(p, BitConverter.ToUInt16(p, at), BitConverter.ToUInt16(p, at + 2) * 2)
        ' The user only appears in a refusal message, and the password is never read. SQL Server
        ' authenticates the login.
        Dim user = field(40)
        Dim catalog = field(68)
        Dim requested = BitConverter.ToInt32(p, 8)
        If requested >= 512 AndAlso requested <= 32767 Then packetSize = requested
        Dim t As New TokenWriter()
        Dim file As String = Nothing
        Dim isMaster = catalog = "" OrElse catalog.Equals("master", StringComparison.OrdinalIgnoreCase)
        If Not isMaster Then file = FindDatabase(catalog)
        ' For master, when there is no master.db, an empty in-memory SQLite database is opened.
        ' The system objects SQL Server keeps in master are therefore absent.
        If isMaster Then file = If(FindDatabase("master"), ":memory:")
        If file Is Nothing Then
            t.ErrorToken(4060, 1, 11, "Cannot open database """ & catalog & """ requested by the login. The login failed.")
            t.ErrorToken(18456, 1, 14, "Login failed for user '" & user & "'.")
            t.Done(&H2, 0, 0)
            Send(t.ToArray())
            Return False
        End If
        db = New SqliteConnection("Data Source=" & file & ";Version=3;Default Timeout=30")
        db.Open()
        Dim dbName = If(isMaster, "master", Path.GetFileNameWithoutExtension(file))
        t.EnvChange(1, t.BVarChar(dbName), t.BVarChar("master"))
        t.EnvChange(7, {5, Collation(0), Collation(1), Collation(2), Collation(3), Collation(4)}, {0})
        Dim ack As New TokenWriter()
        ack.W.Write(CByte(1))
        ack.W.Write(New Byte() {&H74, 0, 0, 4})
        ack.W.Write(ack.BVarChar("Microsoft SQL Server"))
        ack.W.Write(New Byte() {16, 0, 3, &HE8})
        Dim body = ack.ToArray()
        t.W.Write(CByte(&HAD)) : t.W.Write(CUShort(body.Length)) : t.W.Write(body)
        t.EnvChange(4, t.BVarChar(packetSize.ToString()), t.BVarChar("4096"))
        t.Done(0, 0, 0)
        Send(t.ToArray())
        Return True
    End Function

    ' SQLBatch payload: ALL_HEADERS (TDS 7.2+) then the UCS-2 text.
    Private Shared Function BatchText(p As Byte()) As String
        Dim skip = 0
        If p.Length >= 4 Then skip = BitConverter.ToInt32(p, 0)
        If skip < 4 OrElse skip > p.Length Then skip = 0
        Return Encoding.Unicode.GetString(p, skip, p.Length - skip)
    End Function
End Class

' Builds a TDS token stream (little-endian).
Class TokenWriter
    Private ReadOnly ms As New MemoryStream()
    Public ReadOnly W As New BinaryWriter(ms, Encoding.Unicode)

    Function ToArray() As Byte()
        W.Flush()
        Return ms.ToArray()
    End Function

    Function BVarChar(s As String) As Byte()
        If s.Length > 255 Then s = s.Substring(0, 255)
        Dim b = Encoding.Unicode.GetBytes(s)
        Dim r(b.Length) As Byte
        r(0) = CByte(s.Length)
        Array.Copy(b, 0, r, 1, b.Length)
        Return r
    End Function

    Sub UsVarChar(s As String)
        W.Write(CUShort(s.Length))
        W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Sub EnvChange(type As Byte, newValue As Byte(), oldValue As Byte())
        W.Write(CByte(&HE3))
        W.Write(CUShort(1 + newValue.Length + oldValue.Length))
        W.Write(type) : W.Write(newValue) : W.Write(oldValue)
    End Sub

    ' ERROR token (0xAA): number, state, class, message, server, procedure, line.
    Sub ErrorToken(number As Integer, state As Byte, severity As Byte, message As String)
        Dim server = "localhost"
        W.Write(CByte(&HAA))
        W.Write(CUShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4))
        W.Write(number) : W.Write(state) : W.Write(severity)
        UsVarChar(message)
        W.Write(BVarChar(server)) : W.Write(CByte(0)) : W.Write(1)
    End Sub

    ' DONE token: status 0x01 more, 0x02 error, 0x10 count valid, 0x20 attention.
    Sub Done(status As Integer, curCmd As Integer, rows As Long)
        W.Write(CByte(&HFD)) : W.Write(CUShort(status)) : W.Write(CUShort(curCmd)) : W.Write(rows)
    End Sub
End Class
