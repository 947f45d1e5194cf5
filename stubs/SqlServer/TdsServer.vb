' Stand-in for SQL Server for runs and tests: listener, TDS 7.4 packets, PRELOGIN/LOGIN7/SQL_BATCH/RPC/TM/ATTENTION.

''' <summary>A small TDS 7.4 server on 127.0.0.1; each catalog is a SQLite file in the data folder.</summary>
Public Class TdsServer
    Private ReadOnly _sessions As New List(Of TdsSession)
    Private _listener As TcpListener
    Private _port As Integer
    Private _running As Boolean
    Friend ReadOnly DataFolder As String, User As String, Password As String, SchemaFile As String

    ''' <summary>Address to bind; 127.0.0.1 unless set before Start.</summary>
    Public Property BindAddress As IPAddress = IPAddress.Loopback

    ''' <param name="port">0 picks a free port.</param>
    Public Sub New(port As Integer, dataFolder As String, user As String, password As String, schemaFile As String)
        _port = port : Me.DataFolder = Path.GetFullPath(dataFolder)
        Me.User = user : Me.Password = password
        Me.SchemaFile = If(String.IsNullOrEmpty(schemaFile), Nothing, Path.GetFullPath(schemaFile))
    End Sub

    ''' <summary>The bound port (after Start).</summary>
    Public ReadOnly Property Port As Integer
        Get
            Return _port
        End Get
    End Property

    ''' <summary>Binds and accepts clients on background threads; returns at once.</summary>
    Public Sub Start()
        Directory.CreateDirectory(DataFolder)
        Dim l As New TcpListener(BindAddress, _port)
        l.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        l.Start()
        _listener = l
        _port = CType(l.LocalEndpoint, IPEndPoint).Port
        _running = True
        Dim t As New Thread(Sub() AcceptLoop(l)) With {.IsBackground = True, .Name = "tds-accept"}
        t.Start()
    End Sub

    Private Sub AcceptLoop(l As TcpListener)
        Do
            Dim client As TcpClient
            Try
                client = l.AcceptTcpClient()
            Catch
                Exit Do
            End Try
            Dim s As New TdsSession(Me, client)
            SyncLock _sessions
                If Not _running Then client.Close() : Exit Do
                _sessions.Add(s)
            End SyncLock
            Dim t As New Thread(Sub()
                                    s.Run()
                                    SyncLock _sessions
                                        _sessions.Remove(s)
                                    End SyncLock
                                End Sub) With {.IsBackground = True, .Name = "tds-session"}
            t.Start()
        Loop
    End Sub

    ''' <summary>Closes the listener and every client connection.</summary>
    Public Sub [Stop]()
        Dim all As TdsSession()
        SyncLock _sessions
            _running = False
            all = _sessions.ToArray()
        End SyncLock
        Try
            If _listener IsNot Nothing Then _listener.Stop()
        Catch
        End Try
        For Each s In all
            s.CloseSocket()
        Next
    End Sub
End Class

''' <summary>Builds a TDS token stream (little-endian).</summary>
Friend Class TdsWriter
    Public ReadOnly Buf As New MemoryStream()
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34} ' Latin1_General_CI_AS

    Sub B(v As Integer)
        Buf.WriteByte(CByte(v And &HFF))
    End Sub
    Sub U16(v As Integer)
        B(v) : B(v >> 8)
    End Sub
    Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Sub Bytes(b As Byte())
        Buf.Write(b, 0, b.Length)
    End Sub
    Sub BVarChar(s As String)
        If s.Length > 255 Then s = s.Substring(0, 255)
        B(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Sub UsVarChar(s As String)
        U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    ''' <summary>Token with a USHORT length prefix.</summary>
    Sub Token(tok As Integer, body As TdsWriter)
        B(tok) : U16(CInt(body.Buf.Length)) : Bytes(body.Buf.ToArray())
    End Sub
    ''' <summary>DONE (FD), DONEPROC (FE), DONEINPROC (FF).</summary>
    Sub Done(tok As Integer, status As Integer, curCmd As Integer, count As Long)
        B(tok) : U16(status) : U16(curCmd) : I64(count)
    End Sub
    Sub ErrorToken(number As Integer, cls As Integer, msg As String)
        Dim t As New TdsWriter()
        ' The server name, procedure name and line number in each error are fixed values, not the
        ' real server name or the failing statement's line.
        t.I32(number) : t.B(1) : t.B(cls) : t.UsVarChar(msg) : t.BVarChar("stand-in") : t.BVarChar("") : t.I32(1)
        Token(&HAA, t)
    End Sub
    Sub EnvChange(type As Integer, newV As String, oldV As String)
        Dim t As New TdsWriter()
        t.B(type) : t.BVarChar(newV) : t.BVarChar(oldV)
        Token(&HE3, t)
    End Sub
    Sub EnvChangeBin(type As Integer, newV As Byte(), oldV As Byte())
        Dim t As New TdsWriter()
        t.B(type) : t.B(newV.Length) : t.Bytes(newV) : t.B(oldV.Length) : t.Bytes(oldV)
        Token(&HE3, t)
    End Sub
End Class

''' <summary>Reads TDS request payloads (little-endian).</summary>
Friend Class TdsReader
    Public ReadOnly D As Byte()
    Public Pos As Integer
    Sub New(d As Byte(), Optional pos As Integer = 0)
        Me.D = d : Me.Pos = pos
    End Sub
    ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= D.Length
        End Get
    End Property
    Function B() As Integer
        Pos += 1 : Return D(Pos - 1)
    End Function
    Function U16() As Integer
        Pos += 2 : Return BitConverter.ToUInt16(D, Pos - 2)
    End Function
    Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(D, Pos - 4)
    End Function
    Function I64() As Long
        Pos += 8 : Return BitConverter.ToInt64(D, Pos - 8)
    End Function
    Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Buffer.BlockCopy(D, Pos, r, 0, n) : Pos += n
        Return r
    End Function
    Function Chars(n As Integer) As String
        Dim s = Encoding.Unicode.GetString(D, Pos, n * 2) : Pos += n * 2
        Return s
    End Function
    Function UIntN(n As Integer) As Long ' unsigned little-endian of n bytes
        Dim v As Long = 0
        For i = n - 1 To 0 Step -1
            v = (v << 8) Or D(Pos + i)
        Next
        Pos += n : Return v
    End Function
    ''' <summary>Skips ALL_HEADERS (TDS 7.2+).</summary>
    Sub SkipAllHeaders()
        If D.Length >= 4 Then
            Dim total = BitConverter.ToInt32(D, 0)
            If total >= 4 AndAlso total <= D.Length Then Pos = total
        End If
    End Sub
End Class

''' <summary>One client connection.</summary>
Friend Class TdsSession
    Private ReadOnly _server As TdsServer
    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private _packetSize As Integer = 4096
    Private _db As SqlEngine
    Private _txId As Long
    Private _reset As Boolean

    Sub New(server As TdsServer, client As TcpClient)
        _server = server : _client = client
        _client.NoDelay = True
        _stream = client.GetStream()
    End Sub

    Sub CloseSocket()
        Try
            _client.Client.Shutdown(SocketShutdown.Both)
        Catch
        End Try
        Try
            _client.Close()
        Catch
        End Try
    End Sub

    Sub Run()
        Try
            Do
                Dim type As Integer
                Dim msg = ReadMessage(type)
                If msg Is Nothing Then Exit Do
                If _reset AndAlso _db IsNot Nothing Then _db.ResetSession()
                Select Case type
                    Case &H12 : Prelogin(msg)
                    Case &H10 : If Not Login(msg) Then Exit Do
                    Case &H1, &H3, &HE
                        If _db Is Nothing Then Exit Do
                        Dim w As New TdsWriter()
                        If type = 1 Then
                            Dim r As New TdsReader(msg) : r.SkipAllHeaders()
                            _db.Run(r.Chars((msg.Length - r.Pos) \ 2), Nothing, w, 0)
                        ElseIf type = 3 Then
                            Rpc(New TdsReader(msg), w)
                        Else
                            Transaction(New TdsReader(msg), w)
                        End If
                        ' The request has already run to its end when the attention is noticed,
                        ' whereas SQL Server stops a running request when it gets an attention.
                        If Not AttentionWaiting() Then Send(w) ' cancelled meanwhile: only the DONE(ATTN) is sent
                    Case &H6 ' attention
                        Dim w As New TdsWriter() : w.Done(&HFD, &H20, 0, 0) : Send(w)
                    Case Else
                        Console.Error.WriteLine("stand-in: unsupported packet type 0x{0:X2}", type)
                        Exit Do
                End Select
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine("stand-in: session error: " & ex.ToString())
        Finally
            CloseSocket()
            If _db IsNot Nothing Then _db.Dispose()
        End Try
    End Sub

    ' ---- packets ----
    Private Function ReadExact(buf As Byte(), off As Integer, n As Integer) As Boolean
        While n > 0
            Dim k = _stream.Read(buf, off, n)
            If k <= 0 Then Return False
            off += k : n -= k
        End While
        Return True
    End Function

    ''' <summary>Reads one message (all packets up to EOM); Nothing on disconnect.</summary>
    Private Function ReadMessage(ByRef type As Integer) As Byte()
        Dim ms As New MemoryStream()
        Dim hdr(7) As Byte
        Dim first = True
        Do
            If Not ReadExact(hdr, 0, 8) Then Return Nothing
            Dim len = (CInt(hdr(2)) << 8) Or hdr(3)
            If len < 8 Then Return Nothing
            Dim body(len - 9) As Byte
            If Not ReadExact(body, 0, len - 8) Then Return Nothing
            If first Then type = hdr(0) : _reset = (hdr(1) And &H8) <> 0 : first = False
            ms.Write(body, 0, body.Length)
            If (hdr(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Function AttentionWaiting() As Boolean
        Dim peek(0) As Byte
        Try
            Return _client.Available > 0 AndAlso _client.Client.Receive(peek, 0, 1, SocketFlags.Peek) = 1 AndAlso peek(0) = 6
        Catch
            Return False
        End Try
    End Function

    Private Sub Send(w As TdsWriter, Optional type As Integer = 4)
        Dim data = w.Buf.ToArray()
        Dim max = _packetSize - 8, off = 0, id = 1
        Do
            Dim n = Math.Min(max, data.Length - off)
            Dim last = off + n >= data.Length
            Dim pkt(n + 7) As Byte
            pkt(0) = CByte(type) : pkt(1) = CByte(If(last, 1, 0))
            pkt(2) = CByte((n + 8) >> 8) : pkt(3) = CByte((n + 8) And &HFF)
            ' The SPID bytes of the header stay zero, where SQL Server puts the session's id.
            pkt(6) = CByte(id And &HFF)
            Buffer.BlockCopy(data, off, pkt, 8, n)
            _stream.Write(pkt, 0, pkt.Length)
            off += n : id += 1
            If last Then Exit Do
        Loop
    End Sub

    ' ---- PRELOGIN ----
    Private Sub Prelogin(msg As Byte())
        Dim traceId As Byte() = Nothing
        Dim p = 0
        While p + 5 <= msg.Length AndAlso msg(p) <> &HFF
            If msg(p) = 5 Then
                Dim o = (CInt(msg(p + 1)) << 8) Or msg(p + 2), l = (CInt(msg(p + 3)) << 8) Or msg(p + 4)
                If o + l <= msg.Length Then traceId = New Byte(l - 1) {} : Buffer.BlockCopy(msg, o, traceId, 0, l)
            End If
            p += 5
        End While
        Dim opts As New List(Of KeyValuePair(Of Integer, Byte()))
        opts.Add(New KeyValuePair(Of Integer, Byte())(0, New Byte() {12, 0, 7, &HD0, 0, 0})) ' VERSION 12.0.2000
        ' Encryption is never offered, so a client that requires it cannot connect, though SQL
        ' Server supports TLS.
        opts.Add(New KeyValuePair(Of Integer, Byte())(1, New Byte() {2}))                   ' ENCRYPT_NOT_SUP
        opts.Add(New KeyValuePair(Of Integer, Byte())(2, New Byte() {0}))                   ' INSTOPT
        opts.Add(New KeyValuePair(Of Integer, Byte())(3, New Byte() {0, 0, 0, 0}))          ' THREADID
        ' Multiple active result sets are reported as off here, though SQL Server supports them.
        opts.Add(New KeyValuePair(Of Integer, Byte())(4, New Byte() {0}))                   ' MARS off
        If traceId IsNot Nothing Then opts.Add(New KeyValuePair(Of Integer, Byte())(5, traceId))
        Dim w As New TdsWriter()
        Dim off = opts.Count * 5 + 1
        For Each o In opts
            w.B(o.Key) : w.B(off >> 8) : w.B(off) : w.B(o.Value.Length >> 8) : w.B(o.Value.Length)
            off += o.Value.Length
        Next
        w.B(&HFF)
        For Each o In opts
            w.Bytes(o.Value)
        Next
        Send(w)
    End Sub

    ' ---- LOGIN7 ----
    Private Function Login(msg As Byte()) As Boolean
        Dim r As New TdsReader(msg)
        Dim field = Function(at As Integer) As String
                        r.Pos = at
                        Dim ib = r.U16(), cch = r.U16()
                        r.Pos = ib
                        Return r.Chars(cch)
                    End Function
        Dim requested = BitConverter.ToInt32(msg, 8)
        Dim user = field(40), db = field(68)
        r.Pos = 44
        Dim ibPw = r.U16(), cchPw = r.U16()
        Dim pw(cchPw * 2 - 1) As Byte
        For i = 0 To pw.Length - 1
            Dim x = msg(ibPw + i) Xor &HA5
            pw(i) = CByte(((x And &HF) << 4) Or (x >> 4))
        Next
        Dim password = Encoding.Unicode.GetString(pw)
        Dim w As New TdsWriter()
        If user <> _server.User OrElse password <> _server.Password Then
            w.ErrorToken(18456, 14, "Login failed for user '" & user & "'.")
            w.Done(&HFD, 2, 0, 0) : Send(w)
            Return False
        End If
        ' An empty database name falls back to master, not to the login's default database as in
        ' SQL Server.
        If String.IsNullOrEmpty(db) Then db = "master"
        Try
            _db = New SqlEngine(_server, db)
        Catch ex As Exception
            w.ErrorToken(4060, 11, "Cannot open database """ & db & """ requested by the login. " & SqlEngine.CleanMessage(ex))
            w.Done(&HFD, 2, 0, 0) : Send(w)
            Return False
        End Try
        _packetSize = If(requested >= 512 AndAlso requested <= 32767, requested, 4096)
        w.EnvChange(1, db, "master")
        ' The collation sent is case-insensitive, but comparisons are done by SQLite, whose
        ' default comparison for = is case-sensitive.
        w.EnvChangeBin(7, TdsWriter.Collation, New Byte() {})
        w.EnvChange(2, "us_english", "")
        Dim ack As New TdsWriter()
        ack.B(1) : ack.Bytes(New Byte() {&H74, 0, 0, 4}) : ack.BVarChar("TDS stand-in") : ack.Bytes(New Byte() {12, 0, 7, &HD0})
        w.Token(&HAD, ack)
        w.EnvChange(4, _packetSize.ToString(CultureInfo.InvariantCulture), "4096")
        w.Done(&HFD, 0, 0, 0)
        Send(w)
        Return True
    End Function

    ' ---- RPC (sp_executesql) ----
    Private Sub Rpc(r As TdsReader, w As TdsWriter)
        r.SkipAllHeaders()
        Do
            Dim nameLen = r.U16()
            ' Only sp_executesql is run, and any other procedure, by name or by id, gets error
            ' 2812, whereas SQL Server runs any stored procedure that exists.
            Dim proc As String = If(nameLen = &HFFFF, If(r.U16() = 10, "sp_executesql", "#proc"), r.Chars(nameLen))
            r.U16() ' option flags
            Dim sql As String = Nothing, args As New List(Of KeyValuePair(Of String, Object)), n = 0, failure As String = Nothing
            While Not r.AtEnd AndAlso r.D(r.Pos) <> &H80 AndAlso r.D(r.Pos) <> &HFF
                Dim name = r.Chars(r.B())
                r.B() ' status flags
                Dim v As Object = Nothing
                Try
                    v = ParamCodec.ReadParam(r)
                Catch ex As NotSupportedException
                    failure = ex.Message : Exit While
                End Try
                ' The second parameter, the declaration list, is read and ignored, so values are
                ' not checked against declared types as SQL Server does.
                If n = 0 Then
                    sql = If(TypeOf v Is String, CStr(v), "")
                ElseIf n > 1 Then
                    args.Add(New KeyValuePair(Of String, Object)(If(name.StartsWith("@"), name, "@" & name), v))
                End If
                n += 1
            End While
            Dim moreRpcs = failure Is Nothing AndAlso Not r.AtEnd
            If failure IsNot Nothing Then
                w.ErrorToken(50000, 16, failure) : w.Done(&HFE, 2, &HE0, 0)
                Exit Do
            ElseIf Not proc.Replace("[", "").Replace("]", "").Split("."c).Last().Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                w.ErrorToken(2812, 16, "Could not find stored procedure '" & proc & "'.")
                w.Done(&HFE, If(moreRpcs, 3, 2), &HE0, 0)
            Else
                _db.Run(If(sql, ""), args, w, If(moreRpcs, 2, 1))
            End If
            If Not moreRpcs Then Exit Do
            r.B() ' batch separator
        Loop
    End Sub

    ' ---- Transaction manager requests (SqlTransaction) ----
    Private Sub Transaction(r As TdsReader, w As TdsWriter)
        r.SkipAllHeaders()
        Dim req = r.U16()
        Dim id = BitConverter.GetBytes(_txId), none = New Byte() {}
        Try
            Select Case req
                Case 5 ' BEGIN_XACT
                    ' The isolation level byte is skipped and no transaction name is read, so
                    ' SQLite's own locking applies instead of the requested isolation level.
                    r.B()
                    _db.Exec("BEGIN")
                    _txId += 1 : w.EnvChangeBin(8, BitConverter.GetBytes(_txId), none)
                Case 7 ' COMMIT_XACT
                    _db.Exec("COMMIT") : w.EnvChangeBin(9, none, id)
                Case 8 ' ROLLBACK_XACT (to a savepoint when named)
                    Dim name = r.Chars(r.B())
                    If name <> "" Then
                        _db.Exec("ROLLBACK TO """ & name.Replace("""", """""") & """")
                    Else
                        _db.Exec("ROLLBACK") : w.EnvChangeBin(10, none, id)
                    End If
                Case 9 ' SAVE_XACT
                    Dim name = r.Chars(r.B())
                    _db.Exec("SAVEPOINT """ & name.Replace("""", """""") & """")
                Case Else
                    ' Only begin, commit, rollback and save requests are handled, and others, such
                    ' as distributed transaction requests, fail here.
                    Throw New NotSupportedException("Transaction request " & req & " is not supported.")
            End Select
            w.Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            w.ErrorToken(50000, 16, SqlEngine.CleanMessage(ex)) : w.Done(&HFD, 2, 0, 0)
        End Try
    End Sub
End Class
