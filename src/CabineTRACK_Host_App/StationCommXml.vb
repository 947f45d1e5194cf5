' Adapts an XML socket connection to the StationComm contract. The constructor wraps the given
' socket in an XmlConnection and subscribes to its close and data events, and Start and Shutdown
' simply start and stop that connection. Every received packet is acknowledged by its sequence
' number. Only packets of the message type have their payload raised through OnDataReceived, and a
' closed socket raises the connection-closed notification.
Namespace CabineTRACK_Host_App
    Public Class StationCommXml
        Inherits StationComm

#Region " Globals "

        Protected mXmlComm As XmlConnection

        Protected mRemoteIPAddress As System.Net.IPAddress

#End Region

#Region " ctor() "

        Public Sub New(ByVal Socket As System.Net.Sockets.Socket)
            mXmlComm = New XmlConnection(Socket)
            AddHandler mXmlComm.SocketClosed, AddressOf mXmlComm_SocketClosed
            AddHandler mXmlComm.DataReceived, AddressOf mXmlComm_DataReceived
        End Sub

#End Region

#Region " Comm Control and Functions "

        Public Overrides ReadOnly Property IsConnected As Boolean
            Get
                If (Not (mXmlComm Is Nothing)) Then
                    If (mXmlComm.IsConnected) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property RemoteEndPoint As System.Net.IPEndPoint
            Get
                If (mXmlComm Is Nothing) Then
                    Return Nothing
                Else
                    Return mXmlComm.RemoteEndPoint
                End If
            End Get
        End Property

        Public Overrides Sub Start()
            If (mXmlComm Is Nothing) Then
                Throw New InvalidOperationException("XML Comm must not be null.")
            End If

            mXmlComm.Start()
        End Sub

        Public Overrides Sub Shutdown()
            If (mXmlComm Is Nothing) Then
                Throw New InvalidOperationException("XML Comm must not be null.")
            End If

            ' Unlike the NAAP variant, the connection reference is kept after stopping, so
            ' IsConnected and RemoteEndPoint still query the stopped connection.
            mXmlComm.Stop()
        End Sub

        Protected Sub mXmlComm_SocketClosed(ByVal XmlConn As XmlConnection)
            OnConnectionClosed()
        End Sub

        Protected Sub mXmlComm_DataReceived(ByVal XmlConn As XmlConnection, ByVal RxPkt As XmlConnection.RxPacket)
            ' The acknowledgement is sent for every packet before its type is checked, so packets
            ' of other types are acknowledged but not passed on.
            SendAck(RxPkt.SeqNum)

            ' The type is compared as a string with XmlPacket.PayloadTypeMSG, and packets with any
            ' other type value are dropped here after their acknowledgement.
            If (RxPkt.Type = XmlPacket.PayloadTypeMSG) Then
                OnDataReceived(RxPkt.Payload)
            End If
        End Sub

        Protected Sub SendAck(ByVal SeqNum As Integer)
            mXmlComm.SendACK(SeqNum)
        End Sub

#End Region

    End Class

    ''' <summary>Packet types of the XML socket protocol.</summary>
    Public NotInheritable Class XmlPacket
        ''' <summary>The packet type that carries a station message.</summary>
        Public Const PayloadTypeMSG As String = "DATA"
    End Class
End Namespace
