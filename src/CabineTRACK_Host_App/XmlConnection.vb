' Runs one TCP connection on its own thread: received bytes go through a character state machine
' that rebuilds packets of the form <TYPE>SEQ>LEN<PAYLOAD, and each DATA packet is raised as a
' copy through DataReceived, while PING packets are dropped and other types are logged. Outgoing
' text uses the same format through SendPacket, a timer sends empty PING packets, and every send
' resets that timer. Parse state lives in mPktState between receive calls, so a packet split over
' several reads is still assembled. When a connection ends, SocketClosed is raised and the thread
' keeps looping until SetSocket supplies a connected socket or shutdown is signalled, and
' OnShutdownEventSet closes the socket so the receive loop can end.
Option Explicit On
Option Strict On

Imports RenleTro.Threading
Imports RenleTro.Logger
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Net
Imports System.Runtime.CompilerServices

Namespace CabineTRACK_Host_App

    ''' <summary>
    ''' Fills the ThreadManager hooks ThreadMain and OnShutdownEventSet and waits on the inherited
    ''' ShutdownEvent.
    ''' </summary>
    Public Class XmlConnection
        Inherits ThreadManager

#Region "Nested Types"

        ''' <summary>
        ''' Holds one parsed packet; SeqNum is a Byte because the parser accepts only sequence
        ''' numbers 0 to 255.
        ''' </summary>
        Public Class RxPacket

            ' Type of send/receive packet
            Public Type As String

            ' Unique sequence number
            Public SeqNum As Byte

            ' Payload
            Public Payload As String

            Public Sub New()

            End Sub

            ''' <summary>
            ''' Used before DataReceived is raised, because the parser reuses and resets its own
            ''' RxPacket right after delivery; handlers get an object the next packet won't
            ''' overwrite.
            ''' </summary>
            Public Sub New(ByVal RxPkt As RxPacket)
                Type = RxPkt.Type
                SeqNum = RxPkt.SeqNum
                Payload = RxPkt.Payload
            End Sub

        End Class

        ''' <summary>
        ''' Parser state kept across ProcessRxData calls: State 0 waits for '&lt;', 1 reads the
        ''' type, 2 the sequence number, 3 the payload length, 4 skips whitespace before the payload
        ''' and 5 reads the rest of it.
        ''' </summary>
        Protected Class RxPacketState

            Public State As Integer
            ''' <summary>
            ''' Collects the characters of whichever field the current state is reading and is
            ''' emptied between fields.
            ''' </summary>
            Public DataBuf As StringBuilder
            Public DataLen As Integer
            Public RxPkt As RxPacket

            Public Sub New()
                State = 0
                DataBuf = New StringBuilder
                RxPkt = New RxPacket
            End Sub

            ''' <summary>
            ''' Returns to waiting for '&lt;'; SeqNum and DataLen keep their old values, but both
            ''' are written again before the next packet uses them.
            ''' </summary>
            Public Sub Reset()
                State = 0
                DataBuf.Length = 0
                RxPkt.Type = Nothing
                RxPkt.Payload = Nothing
            End Sub

        End Class

#End Region

#Region "Events and Delegates"

        Public Delegate Sub SocketClosedEventHandler(ByVal sender As XmlConnection)
        Public Event SocketClosed As SocketClosedEventHandler

        Public Delegate Sub DataReceivedEventHandler(ByVal sender As XmlConnection, ByVal RxPkt As RxPacket)
        Public Event DataReceived As DataReceivedEventHandler

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The socket needs a remote endpoint, since its text forms the name; an endpoint that is
        ''' not an IPEndPoint leaves mRemoteEndPoint as Nothing.
        ''' </summary>
        Public Sub New(ByVal Socket As Socket)

            ' Must have non-nothing socket to operate on
            If Socket Is Nothing Then
                ' With Nothing rejected here and SetSocket storing only non-Nothing sockets,
                ' mSocket is not Nothing after construction within this class.
                Throw New ArgumentNullException("Socket")
            End If

            ' Store connection socket
            mSocket = Socket

            ' Get IP endpoint
            mRemoteEndPoint = TryCast(mSocket.RemoteEndPoint, IPEndPoint)

            ' Create name from endpoint
            mName = "TCP client " & mSocket.RemoteEndPoint.ToString

        End Sub

#End Region

#Region "Constants"

        ''' <summary>
        ''' Serves as the receive timeout, the ping timer period and the idle wait between
        ''' connection checks.
        ''' </summary>
        Protected Const WAKEUP_INTERVAL_MS As Integer = 1000
        ''' <summary>
        ''' Size of one receive chunk; longer packets are assembled over several reads because parse
        ''' state persists.
        ''' </summary>
        Protected Const RX_BUFFER_SIZE As Integer = 2048

#End Region

#Region "Variables"

        Protected mName As String
        Protected mSocket As Socket
        Protected mRemoteEndPoint As IPEndPoint
        Protected mSendSocketError As SocketError
        Protected mRecvSocketError As SocketError
        Protected mRxData(RX_BUFFER_SIZE - 1) As Byte
        ''' <summary>
        ''' Written as decimal text into every outgoing packet; it starts at &amp;H41, so packets
        ''' carry 65, and nothing in this class changes it.
        ''' </summary>
        Protected mTxSeqNum As Byte = &H41
        Protected mPktState As New RxPacketState
        ''' <summary>
        ''' Created anew each time ThreadMain finds a connected socket.
        ''' </summary>
        Protected mTxPingTimer As StartStopTimer

#End Region

#Region "Public Properties"

        Public ReadOnly Property IsConnected() As Boolean
            Get
                ' True only when a socket is held and it reports Connected, which reflects the
                ' last socket operation rather than a live probe.
                Return Not (mSocket Is Nothing OrElse Not mSocket.Connected = True)
            End Get
        End Property

        Public ReadOnly Property RemoteEndPoint() As IPEndPoint
            Get
                Return mRemoteEndPoint
            End Get
        End Property

        Public ReadOnly Property RemoteIPAddress() As String
            Get
                ' The endpoint is fixed by the constructor, so whether an address is returned
                ' depends on the original socket's endpoint type, not on the current connection;
                ' otherwise the text of IPAddress.None is returned.
                Dim RemoteEndPt As IPEndPoint

                ' Get endpoint
                RemoteEndPt = RemoteEndPoint

                ' Are we connected?
                If RemoteEndPt IsNot Nothing Then

                    ' Yes, return remote IP address
                    Return RemoteEndPt.Address.ToString

                Else

                    ' No, return no address
                    Return IPAddress.None.ToString

                End If

            End Get
        End Property

        Public Overrides ReadOnly Property Name() As String
            Get
                Return mName
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' mName and mRemoteEndPoint are not updated here, so Name and RemoteEndPoint still
        ''' describe the socket given to the constructor. The old socket is shut down and
        ''' closed, and a new one is kept only if already connected.
        ''' </summary>
        Public Sub SetSocket(ByVal NewSocket As Socket)

            ' Do we have a socket?
            If mSocket IsNot Nothing Then

                ' Yes, are we connected?
                If mSocket.Connected = True Then

                    ' Yes, shutdown socket
                    mSocket.Shutdown(SocketShutdown.Both)

                End If
                ' The old socket is closed even if it was never connected; if NewSocket is Nothing
                ' or not connected, mSocket keeps this closed socket and ThreadMain stays in its
                ' waiting branch.
                mSocket.Close()
            End If

            ' Non-nothing socket passed in?
            If NewSocket IsNot Nothing Then

                ' Yes, are we connected?
                If NewSocket.Connected = True Then

                    ' Yes, save new socket
                    mSocket = NewSocket

                End If
            End If

        End Sub

        ''' <summary>
        ''' Example: SendPacket("DATA", "abc") sends &lt;DATA&gt;65&gt;3&lt;abc. Data.Length counts
        ''' characters, which equals the bytes sent because Send encodes ASCII, one byte per
        ''' character.
        ''' </summary>
        Public Sub SendPacket(ByVal Type As String, ByVal Data As String)

            ' Build and send packet
            Send("<" & Type & ">" & CStr(mTxSeqNum) & ">" & CStr(Data.Length) & "<" & Data)

        End Sub

        ''' <summary>
        ''' The acknowledged number travels as the payload, so SendAck(7) sends
        ''' &lt;HOST_ACK&gt;65&gt;1&lt;7.
        ''' </summary>
        Public Sub SendAck(ByVal SeqNum As Integer)
            SendPacket("HOST_ACK", CStr(SeqNum))
        End Sub

#End Region

#Region "Thread Main"

        ''' <summary>
        ''' Thread main
        ''' </summary>
        Protected Overrides Sub ThreadMain()
            Dim Done As Boolean
            ' The only handle waited on between connection checks is the shutdown event.
            Dim [Handles]() As WaitHandle = {ShutdownEvent}
            Dim NumReceived As Integer

            Done = False
            Do

                ' An exception escaping an iteration is logged and Infrastructure.ShutdownApp is
                ' called, after which the loop goes on until the shutdown event is seen.
                Try

                    ' Are we connected?
                    If mSocket.Connected = True Then

                        ' Yes, set receive timeout
                        mSocket.ReceiveTimeout = WAKEUP_INTERVAL_MS

                        ' Create ping send timer
                        mTxPingTimer = New StartStopTimer(New TimerCallback(AddressOf TxPing), _
                                                                     TimeSpan.FromMilliseconds(WAKEUP_INTERVAL_MS))

                        ' The receive timeout makes Receive return about once per interval with a
                        ' timeout code, which the Select ignores, so the loop condition gets to
                        ' recheck the shutdown event.
                        Try

                            ' Start ping send timer
                            mTxPingTimer.Start()

                            ' A stop closes the socket from another thread, which Mono does not
                            ' report through Connected, so the stop event ends the loop too.
                            Do While mSocket.Connected = True AndAlso Not ShutdownEvent.WaitOne(0, False)

                                ' Receive some data
                                NumReceived = mSocket.Receive(mRxData, 0, mRxData.Length, SocketFlags.None, mRecvSocketError)

                                ' Get socket error
                                Select Case mRecvSocketError

                                    ' With this Receive overload socket errors come back in
                                    ' mRecvSocketError instead of being thrown; codes other than
                                    ' Success and WouldBlock, including a timeout, are left to the
                                    ' Connected test of the loop.
                                    Case SocketError.Success

                                        Select Case NumReceived
                                            Case Is < 0
                                                log.Log(LogLevel.Warning, "Negative byte count received")
                                            Case 0
                                                ' A successful receive of no bytes means the
                                                ' station closed the connection.
                                                mSocket.Close()
                                            Case Else
                                                ' Only the bytes actually read are passed on; the
                                                ' rest of mRxData holds data from earlier reads.
                                                ProcessRxData(mRxData, NumReceived)
                                        End Select

                                    Case SocketError.WouldBlock
                                        ' NOP

                                End Select
                            Loop
                        Catch ex As Exception
                            ' Finally then stops the ping timer and raises SocketClosed, so
                            ' SocketClosed follows each connected session however it ended.
                            log.Log(LogLevel.Error, "Exception in connection thread: {0}", ex)
                            Infrastructure.ShutdownApp()
                        Finally

                            ' Stop ping send timer
                            mTxPingTimer.Stop()

                            ' Raise socket closed event
                            RaiseEvent SocketClosed(Me)

                        End Try

                    Else

                        ' No, wait to be woken up
                        ManageShutdownMsgQueue(WAKEUP_INTERVAL_MS)

                    End If

                    ' Shutdown requested?
                    If ShutdownEvent.WaitOne(0, False) Then
                        Done = True
                    Else
                        ' Waits up to one interval or until shutdown is signalled, then loops to
                        ' look for a connected socket again, which SetSocket may have supplied.
                        WaitHandle.WaitAny([Handles], WAKEUP_INTERVAL_MS, False)
                    End If

                Catch ex As Exception
                    log.Log(LogLevel.Error, "Exception in connection thread: {0}", ex)
                    Infrastructure.ShutdownApp()
                End Try

            Loop Until Done

        End Sub

#End Region

#Region "Protected Methods"

        ''' <summary>
        ''' Closing the socket breaks the connection thread out of its receive loop; the ping timer
        ''' is stopped before the close.
        ''' </summary>
        Protected Overrides Sub OnShutdownEventSet()

            ' Stop ping send timer
            If mTxPingTimer IsNot Nothing Then
                mTxPingTimer.Stop()
            End If

            ' Close socket
            mSocket.Close()

        End Sub

        ''' <summary>
        ''' ASCII encoding turns characters above 127 into '?' and makes each character one byte,
        ''' keeping the length field written by SendPacket equal to the bytes sent.
        ''' </summary>
        Protected Sub Send(ByVal Str As String)
            Dim TextEncoding As New System.Text.ASCIIEncoding()
            Dim StrBuf() As Byte

            ' Encode string
            StrBuf = TextEncoding.GetBytes(Str)

            ' Send data
            Send(StrBuf, 0, StrBuf.Length)

        End Sub

        Protected Sub Send(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Size As Integer)
            If IsConnected Then
                ' Socket errors are written to mSendSocketError rather than thrown, and nothing is
                ' sent while IsConnected is False.
                mSocket.Send(Buffer, Offset, Size, SocketFlags.None, mSendSocketError)
            End If
            ' The ping timer is reset after every attempt, whether or not data went out.
            mTxPingTimer.Reset()
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)> _
        Protected Sub ProcessRxData(ByVal RxData() As Byte, ByVal Count As Integer)
            Dim Index As Integer
            Dim Ch As Char
            Dim SeqNum As Byte
            Dim DataLen As Integer

            Try

                ' Bytes are handled one at a time, each mapped by ChrW to the character of the
                ' same code; one call may finish zero or several packets, and a partial packet
                ' stays in mPktState for the next call.
                For Index = 0 To Count - 1

                    ' Get next data value
                    Ch = ChrW(RxData(Index))

                    ' Example: <DATA>12>3<abc moves through states 0, 1, 2 and 3, enters 4 and
                    ' then 5 on 'a', and is delivered when 'c' makes the payload three characters
                    ' long.
                    Select Case mPktState.State

                        ' Anything before a '<', including stray bytes after a finished packet, is
                        ' discarded.
                        Case 0

                            ' Wait for type start
                            If Ch = "<" Then
                                mPktState.State = 1
                            Else

                                ' Packet not started, reset packet state
                                mPktState.Reset()

                            End If

                        ' Type characters must be letters or digits, so an underscore or space
                        ' aborts the packet.
                        Case 1

                            ' Get type
                            If Char.IsLetterOrDigit(Ch) = True Then

                                ' Save type
                                mPktState.DataBuf.Append(Ch)

                            ElseIf Ch = ">" Then

                                ' Save type
                                mPktState.RxPkt.Type = mPktState.DataBuf.ToString

                                ' Reset data buffer
                                mPktState.DataBuf.Length = 0
                                mPktState.State = 2

                            Else

                                LogProcessRxDataError(mPktState.State, Ch)
                                mPktState.Reset()

                            End If

                        Case 2

                            ' Get sequence number
                            If Char.IsDigit(Ch) = True Then

                                ' Save sequence number
                                mPktState.DataBuf.Append(Ch)

                            ElseIf Ch = ">" Then

                                ' Byte.TryParse rejects an empty field and values above 255, so
                                ' <DATA>300>... is logged and dropped.
                                If Byte.TryParse(mPktState.DataBuf.ToString, SeqNum) Then

                                    ' Save sequence number
                                    mPktState.RxPkt.SeqNum = SeqNum

                                    ' Reset data buffer
                                    mPktState.DataBuf.Length = 0
                                    mPktState.State = 3

                                Else

                                    LogProcessRxDataError(mPktState.State, Ch)
                                    mPktState.Reset()

                                End If

                            Else

                                LogProcessRxDataError(mPktState.State, Ch)
                                mPktState.Reset()

                            End If

                        Case 3

                            ' Get data length
                            If Char.IsDigit(Ch) = True Then

                                ' Save data length
                                mPktState.DataBuf.Append(Ch)

                            ElseIf Ch = "<" AndAlso Not Integer.TryParse(mPktState.DataBuf.ToString, DataLen) Then

                                LogProcessRxDataError(mPktState.State, Ch)
                                mPktState.Reset()

                            ElseIf Ch = "<" Then

                                ' Save data length
                                mPktState.DataLen = DataLen

                                ' A zero-length packet such as <PING>65>0< is complete at its '<';
                                ' its Payload stays Nothing because Reset cleared it.
                                If mPktState.DataLen = 0 Then

                                    ' Raise received data event
                                    ProcessRxPacket(mPktState.RxPkt)

                                    ' Reset packet state
                                    mPktState.Reset()

                                Else
                                    ' Reset data buffer
                                    mPktState.DataBuf.Length = 0
                                    mPktState.State = 4
                                End If

                            Else

                                LogProcessRxDataError(mPktState.State, Ch)
                                mPktState.Reset()

                            End If

                        ' Leading whitespace is skipped and not counted toward DataLen, so
                        ' <DATA>1>2< ab delivers "ab".
                        Case 4

                            ' Skip characters ahead of data
                            If Char.IsWhiteSpace(Ch) = True Then
                                ' NOP
                            Else

                                ' Save next data
                                mPktState.DataBuf.Append(Ch)
                                mPktState.State = 5

                                ' A one-byte payload is complete with its first byte.
                                If mPktState.DataBuf.Length = mPktState.DataLen Then
                                    mPktState.RxPkt.Payload = mPktState.DataBuf.ToString
                                    ProcessRxPacket(mPktState.RxPkt)
                                    mPktState.Reset()
                                End If

                            End If

                        ' Whitespace is kept from here on; the packet is delivered and reset as
                        ' soon as the length is reached, so the guard on appending only bounds the
                        ' buffer.
                        Case 5

                            ' Get next data value
                            If (mPktState.DataBuf.Length < mPktState.DataLen) Then
                                mPktState.DataBuf.Append(Ch)
                            End If

                            ' Got all data?
                            If mPktState.DataBuf.Length = mPktState.DataLen Then

                                ' Yes, save packet payload
                                mPktState.RxPkt.Payload = mPktState.DataBuf.ToString

                                ' Raise received data event
                                ProcessRxPacket(mPktState.RxPkt)

                                ' Reset packet state
                                mPktState.Reset()

                            End If

                        ' Reached only if State holds a value outside 0 to 5.
                        Case Else

                            ' Unknown state
                            LogProcessRxDataError(mPktState.State, Ch)
                            mPktState.Reset()

                    End Select

                Next Index

            Catch ex As Exception
                ' The rest of this chunk is not parsed once an exception is caught here.
                log.Log(LogLevel.Error, "Exception while processing received data: {0}", ex)
                Infrastructure.ShutdownApp()
            End Try

        End Sub

        ''' <summary>
        ''' Logs the state and the character that did not fit it.
        ''' </summary>
        Protected Sub LogProcessRxDataError(ByVal State As Integer, ByVal Ch As Char)
            log.Log(LogLevel.Warning, "Unexpected data received while processing: state={0}, ch=@{1}", State, CStr(Ch))
        End Sub

        ''' <summary>
        ''' Runs on the connection thread, so a slow DataReceived handler delays further receives;
        ''' type names are compared case-sensitively.
        ''' </summary>
        Protected Sub ProcessRxPacket(ByVal RxPkt As RxPacket)

            ' Which type?
            Select Case RxPkt.Type

                Case "DATA"

                    ' Data packet, raise received data event
                    RaiseEvent DataReceived(Me, New RxPacket(RxPkt))

                Case "PING"

                    ' Ping, nothing to do

                Case Else

                    log.Log(LogLevel.Warning, "Unknown packet type was received: {0}", RxPkt.Type)

            End Select

        End Sub

        ''' <summary>
        ''' Timer callback; TxLock is a Static local in an instance method, so each connection has
        ''' its own lock, and a tick that finds a ping still sending skips it instead of waiting.
        ''' </summary>
        Protected Sub TxPing(ByVal Obj As Object)
            Static TxLock As Object = New Object()

            ' Send ping unless one is already being sent
            If Monitor.TryEnter(TxLock) Then
                Try
                    SendPacket("PING", "")
                Finally
                    Monitor.Exit(TxLock)
                End Try
            End If
        End Sub

#End Region

    End Class

End Namespace
