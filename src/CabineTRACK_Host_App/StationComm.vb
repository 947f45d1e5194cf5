' Abstract base for a station connection. Subclasses supply the connection state, the remote
' endpoint, Start and Shutdown, and call the protected On methods to raise DataReceived and
' ConnectionClosed with the instance as sender. The address and port properties read
' RemoteEndPoint and fall back to fixed values when it is Nothing.
Option Explicit On
Option Strict On

Imports System.Net
Imports System.Net.Sockets

Namespace CabineTRACK_Host_App
Public MustInherit Class StationComm
#Region "  Constructors  "
	Protected Sub New()
	End Sub
#End Region
#Region "  Delegates  "
	Public Delegate Sub ConnectionClosedDelegate(ByVal sender As StationComm)
	Public Delegate Sub DataReceivedDelegate(ByVal sender As StationComm, ByVal Data As String)
#End Region
#Region "  Events  "
	Public Event ConnectionClosed As ConnectionClosedDelegate
	Public Event DataReceived As DataReceivedDelegate
#End Region
#Region "  Properties  "
	Public ReadOnly Property RemoteIPAddress() As String
		Get
			Dim ep As IPEndPoint = RemoteEndPoint
			If ep Is Nothing Then Return (IPAddress.None).ToString
			Return ep.Address.ToString
		End Get
	End Property
	Public ReadOnly Property RemotePort() As Integer
		Get
			Dim ep As IPEndPoint = RemoteEndPoint
			' Without an endpoint the port reads as 5060, not zero.
			If ep Is Nothing Then Return 5060
			Return ep.Port
		End Get
	End Property
	Public MustOverride ReadOnly Property IsConnected() As Boolean
	Public MustOverride ReadOnly Property RemoteEndPoint() As IPEndPoint
#End Region
#Region "  Public Functions  "
	Public MustOverride Sub Start()
	Public MustOverride Sub Shutdown()
#End Region
#Region "  Protected Functions  "
	''' <summary>
	''' An override that skips the base call stops subscribers from receiving the event.
	''' </summary>
	Protected Overridable Sub OnConnectionClosed()
		RaiseEvent ConnectionClosed(Me)
	End Sub
	Protected Overridable Sub OnDataReceived(ByVal Data As String)
		RaiseEvent DataReceived(Me, Data)
	End Sub
#End Region
End Class
End Namespace
