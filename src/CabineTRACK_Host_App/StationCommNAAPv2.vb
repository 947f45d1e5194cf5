' Adapts a NAAP session to the StationComm contract, so callers can start, query and shut down a
' station link without handling the session directly. The constructor subscribes to session
' events. When channel 1 starts, each message it receives is answered with a reply and its payload
' is passed up through OnDataReceived. When channel 1 closes, the connection-closed notification
' is raised and the channel reference is dropped. SendMSG sends over that same channel and does
' nothing until the channel has started.
Imports RenleTro.NAAP
Imports RenleTro.Logger

Namespace CabineTRACK_Host_App
    Public Class StationCommNAAPv2
        Inherits StationComm

#Region " Globals "

        Protected mSession As Session

        Protected mChannel As Channel

#End Region

#Region " ctor() "

        ''' <summary>
        ''' Handlers are attached here, before Start can be called, so channel events raised once
        ''' the session starts reach this instance.
        ''' </summary>
        Public Sub New(ByVal Session As Session)
            If (Session Is Nothing) Then
                Throw New ArgumentNullException("NAAP session must not be null.")
            End If

            mSession = Session
            AddHandler mSession.Closed, AddressOf mSession_Closed
            AddHandler mSession.ChannelStarted, AddressOf mSession_ChannelStarted
            AddHandler mSession.ChannelClosed, AddressOf mSession_ChannelClosed
        End Sub

#End Region

#Region " Comm Control and Functions "

        Public Overrides ReadOnly Property IsConnected As Boolean
            Get
                If (Not (mSession Is Nothing)) Then
                    If (mSession.IsConnected) Then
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
                If (mSession Is Nothing) Then
                    Return Nothing
                Else
                    Return mSession.RemoteEndPoint
                End If
            End Get
        End Property

        ''' <summary>
        ''' Throws once Shutdown has run, because Shutdown clears mSession.
        ''' </summary>
        Public Overrides Sub Start()
            If (mSession Is Nothing) Then
                Throw New InvalidOperationException("NAAP session must not be null.")
            End If

            mSession.Start()
        End Sub

        Public Overrides Sub Shutdown()
            If (mSession Is Nothing) Then
                Throw New InvalidOperationException("NAAP session must not be null.")
            End If

            mSession.Close()
            ' With both references cleared, IsConnected returns false, RemoteEndPoint returns
            ' Nothing, and any later Start or Shutdown throws.
            mSession = Nothing
            mChannel = Nothing
        End Sub

        Protected Sub mSession_Closed(ByVal Session As Session)

        End Sub

        Protected Sub mSession_ChannelStarted(ByVal Channel As Channel)
            ' Only channel 1 is tracked and other channels are ignored; a second start of channel
            ' 1 replaces mChannel with the newer channel.
            If (Channel.ChannelID = 1) Then
                mChannel = Channel
                AddHandler Channel.MSGReceived, AddressOf mChannel_MSGReceived
            End If
        End Sub

        Protected Sub mSession_ChannelClosed(ByVal Channel As Channel)
            If (Channel.ChannelID = 1) Then
                ' The close notification is raised while mChannel is still set, before its handler
                ' is detached and the reference is cleared.
                OnConnectionClosed()

                RemoveHandler mChannel.MSGReceived, AddressOf mChannel_MSGReceived
                mChannel = Nothing
            End If
        End Sub

        Protected Sub mChannel_MSGReceived(ByVal Channel As Channel, ByVal Msg As RenleTro.NAAP.Message)
            ' Each incoming message is answered before its payload is passed on, so the reply does
            ' not wait on OnDataReceived handlers.
            SendRPY(Msg, "" & DateTime.Now.ToString(""))
            OnDataReceived(Msg.Payload)
        End Sub

#End Region

#Region " Transmit "

        ''' <summary>
        ''' Sends a payload on channel 1 and reads the answer from the Reply object that SendMSG
        ''' fills in. RPYPayload is set to Nothing first and then to the reply payload on success.
        ''' It is left as the caller passed it when there is no channel or the session is gone. A
        ''' failed send or an undecodable reply is logged, not thrown.
        ''' </summary>
        Protected Sub SendMSG(ByVal MSGPayload As String, ByRef RPYPayload As String)
            If (Not (mChannel Is Nothing)) Then
                If (mSession Is Nothing) Then
                    Return
                Else
                    RPYPayload = Nothing
                    Dim RPY As Reply = New Reply
                    If (mChannel.SendMSG(MSGPayload, RPY)) Then
                        RPYPayload = RPY.Payload
                        If (RPYPayload Is Nothing) Then
                            Log(LogLevel.Debug, "RPY is packet, but could not decode payload.", {})
                        End If
                    Else
                        Log(LogLevel.Error, "Failed to send MSG, RPY not received.", {})
                    End If
                End If
            End If
        End Sub

        Protected Sub SendRPY(ByVal Msg As RenleTro.NAAP.Message, ByVal RPYPayload As String)
            ' The reply is built from the received message itself, so sending it does not depend
            ' on mChannel.
            Msg.CreateReply(RPYPayload)
        End Sub

#End Region

    End Class
End Namespace
