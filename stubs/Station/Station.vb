' Stand-in for an RFID station device, for runs of the host: connects from a given local (loopback) address,
' sends the messages given on the command line, prints what the host answers, then stays connected a while.
'
'   Station.exe --protocol xml|naap --host 127.0.0.1 --port <port> --local 127.0.0.2
'               [--stay <seconds>] [--delay <ms between messages>] <message> [<message> ...]
'
' A message is XML text, or @file naming a file that holds it.
'   naap: session protocol (the host's listener port): starts channel 1, sends each message as a MSG,
'         prints "RPY <payload>" for each reply (10 s timeout each; "NORPY <n>" when none came).
'   xml:  raw socket (the host's listener port + 1): sends each message as "<DATA>SEQ>LEN<PAYLOAD", SEQ from 1,
'         LEN the payload's byte count; waits up to 10 s for "<HOST_ACK>..>..<SEQ>" (prints "ACK <seq>",
'         or "NOACK <seq>"); PING packets are ignored, other packets printed as "<TYPE> <payload>".
' Host messages on the naap channel are printed as "MSG <payload>" and answered with an empty RPY.
' Exit code: 0 every message answered, 1 otherwise (or bad arguments), 2 connection refused or closed by the
' host (prints "CLOSED").

Module Station
    Private mClosedByHost As New ManualResetEvent(False)
    Private mClosing As Boolean
    Private ReadOnly mAckLock As New Object
    Private ReadOnly mAcks As New HashSet(Of Integer)

    Function Main(args As String()) As Integer
        Dim protocol As String = Nothing, host As String = "127.0.0.1", local As String = "127.0.0.2"
        Dim port As Integer = 0, stay As Double = 0, delay As Integer = 0
        Dim messages As New List(Of String)
        Try
            Dim i As Integer = 0
            Do While i < args.Length
                Dim a As String = args(i)
                If a.StartsWith("--") AndAlso i + 1 >= args.Length Then Throw New ArgumentException("missing value for " & a)
                Select Case a
                    Case "--protocol" : i += 1 : protocol = args(i).ToLowerInvariant()
                    Case "--host" : i += 1 : host = args(i)
                    Case "--port" : i += 1 : port = Integer.Parse(args(i))
                    Case "--local" : i += 1 : local = args(i)
                    Case "--stay" : i += 1 : stay = Double.Parse(args(i), Globalization.CultureInfo.InvariantCulture)
                    Case "--delay" : i += 1 : delay = Integer.Parse(args(i))
                    Case Else
                        If a.StartsWith("--") Then Throw New ArgumentException("unknown option " & a)
                        messages.Add(If(a.StartsWith("@"), File.ReadAllText(a.Substring(1)), a).Trim())
                End Select
                i += 1
            Loop
            If protocol <> "xml" AndAlso protocol <> "naap" Then Throw New ArgumentException("--protocol xml|naap required")
            If port <= 0 Then Throw New ArgumentException("--port required")
        Catch ex As Exception
            Console.Error.WriteLine("Station: " & ex.Message)
            Console.Error.WriteLine("usage: Station.exe --protocol xml|naap --host 127.0.0.1 --port <port> --local 127.0.0.2 [--stay <seconds>] [--delay <ms>] <message|@file> ...")
            Return 1
        End Try

        Dim remote As New IPEndPoint(IPAddress.Parse(host), port)
        Dim result As Integer
        Try
            If protocol = "naap" Then
                result = RunNaap(IPAddress.Parse(local), remote, messages, delay, stay)
            Else
                result = RunXml(IPAddress.Parse(local), remote, messages, delay, stay)
            End If
        Catch ex As SocketException
            Console.Error.WriteLine("Station: " & ex.Message)
            result = 2
        End Try
        If result = 2 Then Console.WriteLine("CLOSED")
        Return result
    End Function

    ' Waits the stay time; True when the host closed the connection meanwhile (or before).
    Private Function WaitStay(seconds As Double) As Boolean
        Return mClosedByHost.WaitOne(TimeSpan.FromSeconds(Math.Max(0, seconds)))
    End Function

    Private Function RunNaap(local As IPAddress, remote As IPEndPoint, messages As List(Of String), delay As Integer, stay As Double) As Integer
        Dim sess As Session = Session.Connect(local, remote)
        AddHandler sess.Closed, Sub(s) If Not mClosing Then mClosedByHost.Set()
        Dim chan As Channel = sess.StartChannel(1)
        AddHandler chan.MSGReceived,
            Sub(ch, msg)
                Console.WriteLine("MSG " & msg.Payload)
                msg.CreateReply("")
            End Sub
        If Not sess.IsConnected Then Return 2
        Dim answered As Integer = 0
        For n As Integer = 0 To messages.Count - 1
            If n > 0 AndAlso delay > 0 Then Thread.Sleep(delay)
            Dim rpy As New Reply
            If chan.SendMSG(messages(n), rpy) Then
                Console.WriteLine("RPY " & rpy.Payload)
                answered += 1
            ElseIf Not sess.IsConnected Then
                Return 2
            Else
                Console.WriteLine("NORPY " & (n + 1))
            End If
        Next
        If WaitStay(stay) OrElse Not sess.IsConnected Then Return 2
        mClosing = True
        sess.Close()
        Return If(answered = messages.Count, 0, 1)
    End Function

    Private Function RunXml(local As IPAddress, remote As IPEndPoint, messages As List(Of String), delay As Integer, stay As Double) As Integer
        Dim sock As New Socket(remote.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
        sock.Bind(New IPEndPoint(local, 0))
        sock.Connect(remote)
        sock.NoDelay = True
        Dim reader As New Thread(Sub() ReadXml(sock))
        reader.IsBackground = True
        reader.Start()
        Dim answered As Integer = 0, seq As Integer = 0
        For n As Integer = 0 To messages.Count - 1
            If n > 0 AndAlso delay > 0 Then Thread.Sleep(delay)
            seq = (seq + 1) Mod 256
            Dim body As Byte() = Encoding.UTF8.GetBytes(messages(n))
            Dim head As Byte() = Encoding.ASCII.GetBytes(String.Format("<DATA>{0}>{1}<", seq, body.Length))
            Try
                sock.Send(head)
                sock.Send(body)
            Catch ex As Exception
                Return 2
            End Try
            Dim deadline As DateTime = DateTime.UtcNow.AddSeconds(10)
            Dim acked As Boolean
            SyncLock mAckLock
                Do Until mAcks.Contains(seq) OrElse mClosedByHost.WaitOne(0)
                    Dim left As Integer = CInt((deadline - DateTime.UtcNow).TotalMilliseconds)
                    If left <= 0 Then Exit Do
                    Monitor.Wait(mAckLock, left)
                Loop
                acked = mAcks.Remove(seq)
            End SyncLock
            If acked Then
                answered += 1
            ElseIf mClosedByHost.WaitOne(0) Then
                Return 2
            Else
                Console.WriteLine("NOACK " & seq)
            End If
        Next
        If WaitStay(stay) Then Return 2
        mClosing = True
        Try
            sock.Shutdown(SocketShutdown.Both)
            sock.Close()
        Catch
        End Try
        Return If(answered = messages.Count, 0, 1)
    End Function

    ' Reads "<TYPE>SEQ>LEN<PAYLOAD" packets until the socket ends.
    Private Sub ReadXml(sock As Socket)
        Try
            Dim input As New BufferedStream(New NetworkStream(sock, False))
            Do
                Dim b As Integer
                Do
                    b = input.ReadByte()
                    If b < 0 Then Exit Try
                Loop Until b = AscW("<"c)
                Dim type As String = ReadUntil(input, ">"c), seqText As String = ReadUntil(input, ">"c)
                Dim lenText As String = ReadUntil(input, "<"c)
                If type Is Nothing OrElse seqText Is Nothing OrElse lenText Is Nothing Then Exit Try
                Dim len As Integer
                If Not Integer.TryParse(lenText, len) OrElse len < 0 Then Continue Do
                Dim body(len - 1) As Byte, got As Integer = 0
                Do While got < len
                    Dim r As Integer = input.Read(body, got, len - got)
                    If r <= 0 Then Exit Try
                    got += r
                Loop
                Dim payload As String = Encoding.UTF8.GetString(body)
                Select Case type
                    Case "HOST_ACK"
                        Console.WriteLine("ACK " & payload)
                        Dim s As Integer
                        If Integer.TryParse(payload.Trim(), s) Then
                            SyncLock mAckLock
                                mAcks.Add(s)
                                Monitor.PulseAll(mAckLock)
                            End SyncLock
                        End If
                    Case "PING"
                    Case Else
                        Console.WriteLine(type & " " & payload)
                End Select
            Loop
        Catch
        End Try
        If Not mClosing Then mClosedByHost.Set()
        SyncLock mAckLock
            Monitor.PulseAll(mAckLock)
        End SyncLock
    End Sub

    ' Text up to (not including) the stop character; Nothing at the end of the stream.
    Private Function ReadUntil(input As Stream, stopChar As Char) As String
        Dim sb As New StringBuilder
        Do
            Dim b As Integer = input.ReadByte()
            If b < 0 Then Return Nothing
            If b = AscW(stopChar) Then Return sb.ToString()
            sb.Append(ChrW(b))
            If sb.Length > 64 Then Return ""
        Loop
    End Function
End Module
