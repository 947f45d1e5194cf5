Namespace CabineTRACK_Host_App
''' <summary>
''' One station as the stations table holds it. The table's dbcode column is where a station's IP
''' address is kept, and that address is the station's identity.
''' </summary>
Public Class StationConfig
    Public Name As String
    Public Description As String
    Public IPAddress As String
    Public StationAlias As String

    Public Shared Function Create() As StationConfig
        Return New StationConfig With {.Name = "", .Description = "", .IPAddress = "", .StationAlias = Nothing}
    End Function

    Public Sub SetDBCode(ByVal DBCode As String)
        IPAddress = DBCode
    End Sub

    Public Function GetDBCode() As String
        Return IPAddress
    End Function

    Public Function ToHostName() As String
        Return IPAddress
    End Function

    Public Overrides Function ToString() As String
        Return IPAddress
    End Function

    ''' <summary>Two configurations are of the same station when their IP addresses match.</summary>
    Public Shared Operator =(ByVal sc1 As StationConfig, ByVal sc2 As StationConfig) As Boolean
        If sc1 Is Nothing OrElse sc2 Is Nothing Then Return sc1 Is sc2
        Return sc1.IPAddress = sc2.IPAddress
    End Operator

    Public Shared Operator <>(ByVal sc1 As StationConfig, ByVal sc2 As StationConfig) As Boolean
        Return Not sc1 = sc2
    End Operator

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return TypeOf obj Is StationConfig AndAlso Me = DirectCast(obj, StationConfig)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return If(IPAddress, "").GetHashCode()
    End Function
End Class
End Namespace
