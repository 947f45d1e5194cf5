' Wraps a station's configuration with its optional status and control objects, and exposes
' configuration fields and online checks that read the status.
Namespace CabineTRACK_Host_App
Public Class StationInfo
    Public StnConfig As StationConfig
    Public StnCtrl As StationControl
    Public StnStatus As StationStatus

    Public Sub New(ByVal StnConfig As StationConfig)
        ' Status and control start as Nothing, so IsEnabled reports False until a status is
        ' assigned.
        Me.New(StnConfig, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal StnConfig As StationConfig, ByVal StnStatus As StationStatus, ByVal StnCtrl As StationControl)
        Me.StnConfig = StnConfig
        Me.StnCtrl = StnCtrl
        Me.StnStatus = StnStatus
    End Sub

    Public ReadOnly Property Name As String
        Get
            ' Name, Description and IPAddress read StnConfig directly, so StnConfig must not be
            ' Nothing.
            Return StnConfig.Name
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return StnConfig.Description
        End Get
    End Property

    Public ReadOnly Property IPAddress As String
        Get
            ' The address is whatever ToHostName returns from the configuration.
            Return StnConfig.ToHostName
        End Get
    End Property


    ''' <summary>
    ''' True while the station is connected, as its last status says: the connection events
    ''' refresh this cell, and the status events the three cells after it.
    ''' </summary>
    Public ReadOnly Property IsEnabled As Boolean
        Get
            Return StnStatus IsNot Nothing AndAlso StnStatus.IsOnLine
        End Get
    End Property

    Public ReadOnly Property IsOnLine As Boolean
        Get
            ' The same online test as IsEnabled picks which embedded resource integer is read, and
            ' the result is True only when that integer is nonzero.
            Return If(StnStatus IsNot Nothing AndAlso StnStatus.IsOnLine, App.EmbeddedResourceReader.ReadInt32(5768) <> 0, App.EmbeddedResourceReader.ReadInt32(5764) <> 0)
        End Get
    End Property
End Class
End Namespace
