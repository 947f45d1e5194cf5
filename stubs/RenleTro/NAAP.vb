' Stand-in for the maker's session protocol library, which can't be had: called members only, with a framing of its own.
'
' Wire format (one TCP connection = one session, any number of channels multiplexed over it):
'   each frame is an ASCII header line followed by LENGTH payload bytes (UTF-8 text, may be 0):
'     TYPE CHANNEL MSGNO LENGTH\r\n<payload>
'   TYPE     START  peer opens channel CHANNEL (MSGNO 0, no payload, no answer)
'            MSG    message MSGNO on CHANNEL; the receiver answers it with an RPY of the same MSGNO
'            RPY    reply to message MSGNO on CHANNEL
'            CLOSE  peer closes channel CHANNEL (MSGNO 0, no payload)
'   CHANNEL, MSGNO, LENGTH  decimal integers >= 0; MSGNO counts up per channel and sender, from 1.
'   LENGTH is the payload's byte count. Example: "START 1 0 0\r\n", then "MSG 1 1 9\r\n<STATUS/>",
'   answered by "RPY 1 1 2\r\nOK".
' A malformed frame, a header longer than 256 bytes, or a payload over 16 MiB ends the session.
' The end of the socket closes every open channel (ChannelClosed for each), then the session (Closed);
' Session.Close() raises them at once on the caller's thread, the peer's end on the reader thread.
' Frames are written whole under one lock per session, so senders on several threads never interleave.
' Nothing is read and no event is raised before Session.Start(); Session.Connect starts its session itself.
' Channel.SendMSG blocks for the RPY: never call it from an event handler (the reader thread).

Namespace RenleTro.NAAP

    Public Module NaapUtils
        Public Function IPAddrPort(address As IPAddress, Optional port As Integer = 0) As String
            Return String.Format("{0}:{1}", address, port)
        End Function
    End Module

    Public Class Listener
        Private ReadOnly mServer As Socket
        Private ReadOnly mEndPoint As IPEndPoint

        Public Sub New(address As IPAddress, port As Integer)
            mEndPoint = New IPEndPoint(address, port)
            mServer = New Socket(address.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
        End Sub

        Public ReadOnly Property Server As Socket
            Get
                Return mServer
            End Get
        End Property

        Public Sub Listen()
            mServer.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            mServer.Bind(mEndPoint)
            mServer.Listen(100)
        End Sub

        Public Function BeginAcceptSession(callback As AsyncCallback, state As Object) As IAsyncResult
            Return mServer.BeginAccept(callback, state)
        End Function

        ' Throws once the listener is stopped (the pending accept then completes with an error).
        Public Function EndAcceptSession(ar As IAsyncResult) As Session
            Return New Session(mServer.EndAccept(ar))
        End Function

        Public Sub StopListening()
            Try
                mServer.Close()
            Catch
            End Try
        End Sub
    End Class

    Public Class Session
        Private Const MaxHeader As Integer = 256
        Private Const MaxPayload As Integer = 16 * 1024 * 1024

        Private ReadOnly mSocket As Socket
        Private ReadOnly mStream As NetworkStream
        Private ReadOnly mRemote As IPEndPoint
        Private ReadOnly mWriteLock As New Object
        Private ReadOnly mChannels As New Dictionary(Of Integer, Channel)
        Private mStarted As Integer
        Private mClosed As Integer

        Public Event Closed(session As Session)
        Public Event ChannelStarted(channel As Channel)
        Public Event ChannelClosed(channel As Channel)

        Friend Sub New(socket As Socket)
            mSocket = socket
            mSocket.NoDelay = True
            mRemote = TryCast(socket.RemoteEndPoint, IPEndPoint)
            mStream = New NetworkStream(socket, False)
        End Sub

        ' Client side: binds to localAddress (port 0), connects, and starts the reader.
        Public Shared Function Connect(localAddress As IPAddress, remote As IPEndPoint) As Session
            Dim s As New Socket(remote.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
            Try
                s.Bind(New IPEndPoint(localAddress, 0))
                s.Connect(remote)
            Catch
                s.Close()
                Throw
            End Try
            Dim session As New Session(s)
            session.Start()
            Return session
        End Function

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return mClosed = 0 AndAlso mSocket.Connected
            End Get
        End Property

        Public ReadOnly Property RemoteEndPoint As IPEndPoint
            Get
                Return mRemote
            End Get
        End Property

        Public Sub Start()
            If Interlocked.Exchange(mStarted, 1) = 1 Then Return
            If mClosed <> 0 Then Return
            Dim t As New Thread(AddressOf ReadLoop)
            t.IsBackground = True
            t.Name = "Session reader " & If(mRemote Is Nothing, "", mRemote.ToString())
            t.Start()
        End Sub

        Public Sub Close()
            Finish()
        End Sub

        Public Function StartChannel(id As Integer) As Channel
            Dim ch As New Channel(Me, id)
            SyncLock mChannels
                mChannels(id) = ch
            End SyncLock
            If Not SendFrame("START", id, 0, Nothing) Then Throw New IOException("Session is closed.")
            Return ch
        End Function

        Friend Function SendFrame(type As String, channel As Integer, msgNo As Integer, payload As String) As Boolean
            If mClosed <> 0 Then Return False
            Dim body As Byte() = Encoding.UTF8.GetBytes(If(payload, ""))
            Dim head As Byte() = Encoding.ASCII.GetBytes(String.Format("{0} {1} {2} {3}" & vbCrLf, type, channel, msgNo, body.Length))
            Dim frame(head.Length + body.Length - 1) As Byte
            Buffer.BlockCopy(head, 0, frame, 0, head.Length)
            Buffer.BlockCopy(body, 0, frame, head.Length, body.Length)
            Try
                SyncLock mWriteLock
                    mStream.Write(frame, 0, frame.Length)
                End SyncLock
                Return True
            Catch
                Finish()
                Return False
            End Try
        End Function

        Private Sub ReadLoop()
            Try
                Dim input As New BufferedStream(mStream)
                Do While mClosed = 0
                    Dim line As String = ReadLine(input)
                    If line Is Nothing Then Exit Do
                    Dim f As String() = line.Split(" "c)
                    Dim ch, no, len As Integer
                    If f.Length <> 4 OrElse Not Integer.TryParse(f(1), ch) OrElse Not Integer.TryParse(f(2), no) _
                        OrElse Not Integer.TryParse(f(3), len) OrElse ch < 0 OrElse len < 0 OrElse len > MaxPayload Then Exit Do
                    Dim body(len - 1) As Byte
                    Dim got As Integer = 0
                    Do While got < len
                        Dim n As Integer = input.Read(body, got, len - got)
                        If n <= 0 Then Exit Do
                        got += n
                    Loop
                    If got < len Then Exit Do
                    Dispatch(f(0), ch, no, Encoding.UTF8.GetString(body))
                Loop
            Catch
            End Try
            Finish()
        End Sub

        ' Header line without its CR LF; Nothing at end of stream or when too long.
        Private Shared Function ReadLine(input As Stream) As String
            Dim buf As New List(Of Byte)
            Do
                Dim b As Integer = input.ReadByte()
                If b < 0 Then Return Nothing
                If b = 10 Then Exit Do
                buf.Add(CByte(b))
                If buf.Count > MaxHeader Then Return Nothing
            Loop
            If buf.Count > 0 AndAlso buf(buf.Count - 1) = 13 Then buf.RemoveAt(buf.Count - 1)
            Return Encoding.ASCII.GetString(buf.ToArray())
        End Function

        Private Function FindChannel(id As Integer) As Channel
            Dim ch As Channel = Nothing
            SyncLock mChannels
                mChannels.TryGetValue(id, ch)
            End SyncLock
            Return ch
        End Function

        Private Sub Dispatch(type As String, id As Integer, no As Integer, payload As String)
            Dim ch As Channel
            Select Case type
                Case "START"
                    SyncLock mChannels
                        If mChannels.ContainsKey(id) Then Return
                        ch = New Channel(Me, id)
                        mChannels(id) = ch
                    End SyncLock
                    Try
                        RaiseEvent ChannelStarted(ch)
                    Catch
                    End Try
                Case "MSG"
                    ch = FindChannel(id)
                    If ch IsNot Nothing Then ch.OnMessage(New Message(ch, no, payload))
                Case "RPY"
                    ch = FindChannel(id)
                    If ch IsNot Nothing Then ch.OnReply(no, payload)
                Case "CLOSE"
                    SyncLock mChannels
                        ch = FindChannel(id)
                        If ch Is Nothing Then Return
                        mChannels.Remove(id)
                    End SyncLock
                    ch.Abort()
                    Try
                        RaiseEvent ChannelClosed(ch)
                    Catch
                    End Try
                Case Else
                    Throw New InvalidDataException("Unknown frame type " & type)
            End Select
        End Sub

        ' Closes the socket once; raises ChannelClosed for each open channel, then Closed (only once started).
        Private Sub Finish()
            If Interlocked.Exchange(mClosed, 1) = 1 Then Return
            Try
                mSocket.Shutdown(SocketShutdown.Both)
            Catch
            End Try
            Try
                mSocket.Close()
            Catch
            End Try
            Dim open As Channel()
            SyncLock mChannels
                open = mChannels.Values.ToArray()
                mChannels.Clear()
            End SyncLock
            For Each ch As Channel In open
                ch.Abort()
                If mStarted <> 0 Then
                    Try
                        RaiseEvent ChannelClosed(ch)
                    Catch
                    End Try
                End If
            Next
            If mStarted <> 0 Then
                Try
                    RaiseEvent Closed(Me)
                Catch
                End Try
            End If
        End Sub
    End Class

    Public Class Channel
        Private Const ReplyTimeoutMs As Integer = 10000

        Private ReadOnly mSession As Session
        Private ReadOnly mId As Integer
        Private ReadOnly mPending As New Dictionary(Of Integer, Reply)
        Private mNextMsgNo As Integer
        Private mAborted As Boolean

        Public Event MSGReceived(channel As Channel, msg As Message)

        Friend Sub New(session As Session, id As Integer)
            mSession = session
            mId = id
        End Sub

        Public ReadOnly Property ChannelID As Integer
            Get
                Return mId
            End Get
        End Property

        Friend ReadOnly Property Session As Session
            Get
                Return mSession
            End Get
        End Property

        ' Sends a MSG and waits (about 10 s) for its RPY; False on timeout or when the channel/session closes.
        Public Function SendMSG(payload As String, reply As Reply) As Boolean
            If reply Is Nothing Then reply = New Reply
            Dim no As Integer
            SyncLock mPending
                If mAborted Then Return False
                mNextMsgNo += 1
                no = mNextMsgNo
                reply.Answered = False
                mPending(no) = reply
            End SyncLock
            Try
                If Not mSession.SendFrame("MSG", mId, no, payload) Then Return False
                Dim deadline As DateTime = DateTime.UtcNow.AddMilliseconds(ReplyTimeoutMs)
                SyncLock mPending
                    Do Until reply.Answered OrElse mAborted
                        Dim left As Integer = CInt((deadline - DateTime.UtcNow).TotalMilliseconds)
                        If left <= 0 Then Exit Do
                        Monitor.Wait(mPending, left)
                    Loop
                    Return reply.Answered
                End SyncLock
            Finally
                SyncLock mPending
                    mPending.Remove(no)
                End SyncLock
            End Try
        End Function

        Friend Sub OnMessage(msg As Message)
            Try
                RaiseEvent MSGReceived(Me, msg)
            Catch
            End Try
        End Sub

        Friend Sub OnReply(no As Integer, payload As String)
            SyncLock mPending
                Dim r As Reply = Nothing
                If mPending.TryGetValue(no, r) Then
                    r.Payload = payload
                    r.Answered = True
                    Monitor.PulseAll(mPending)
                End If
            End SyncLock
        End Sub

        ' Fails every SendMSG still waiting.
        Friend Sub Abort()
            SyncLock mPending
                mAborted = True
                Monitor.PulseAll(mPending)
            End SyncLock
        End Sub
    End Class

    Public Class Message
        Private ReadOnly mChannel As Channel
        Private ReadOnly mMsgNo As Integer
        Private ReadOnly mPayload As String

        Friend Sub New(channel As Channel, msgNo As Integer, payload As String)
            mChannel = channel
            mMsgNo = msgNo
            mPayload = payload
        End Sub

        Public ReadOnly Property Payload As String
            Get
                Return mPayload
            End Get
        End Property

        ' Sends the RPY for this message on its channel (silently dropped once the session is closed).
        Public Sub CreateReply(payload As String)
            mChannel.Session.SendFrame("RPY", mChannel.ChannelID, mMsgNo, payload)
        End Sub
    End Class

    Public Class Reply
        Public Sub New()
        End Sub

        Public Property Payload As String

        Friend Answered As Boolean
    End Class

End Namespace
