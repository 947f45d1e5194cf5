' Stand-in for the maker's class library (tag data part), which can't be had: called members only.

Imports System.Globalization
Imports System.Xml

Namespace RenleTro.CabineTRACK.CALVENEX

    ''' <summary>The fields that a cabinet tag's identifier carries.</summary>
    Public Interface IAWCTag
        Function GetManufacturerCode() As Short
        Function GetPlantCode() As Short
        Function GetStationId() As Short
        Function GetShiftDate() As Date
        Function GetShift() As Short
        Function GetSerialNumber() As Integer
        Function GetItemCode() As String
    End Interface

    ''' <summary>
    ''' A 96-bit tag identifier, given as 24 hexadecimal digits. Bit layout of this stand-in, from
    ''' the most significant bit:
    '''   header 8 | manufacturer 12 | plant 8 | station 8 | shift date 16 (days since 2000-01-01)
    '''   | shift 4 | serial number 24 | item code 16 (written as 4 hexadecimal digits)
    ''' </summary>
    Public Class CALVENEX96
        Implements IAWCTag

        Public Shared ReadOnly ShiftDateOrigin As New Date(2000, 1, 1)

        Private ReadOnly mBits As Byte()

        Public Sub New(ByVal HexTagId As String)
            If HexTagId Is Nothing OrElse HexTagId.Length <> 24 Then Throw New ArgumentException("A 96-bit tag id has 24 hexadecimal digits.", "HexTagId")
            mBits = New Byte(11) {}
            For i As Integer = 0 To 11
                mBits(i) = Byte.Parse(HexTagId.Substring(i * 2, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture)
            Next
        End Sub

        Public Shared Function TryParse(ByVal HexTagId As String) As CALVENEX96
            Try
                Return New CALVENEX96(HexTagId)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>Reads Count bits (at most 32) starting at bit Offset from the most significant.</summary>
        Private Function Bits(ByVal Offset As Integer, ByVal Count As Integer) As Long
            Dim value As Long = 0
            For i As Integer = Offset To Offset + Count - 1
                value = (value << 1) Or ((mBits(i \ 8) >> (7 - (i Mod 8))) And 1)
            Next
            Return value
        End Function

        Public ReadOnly Property Header As Integer
            Get
                Return CInt(Bits(0, 8))
            End Get
        End Property

        Public Function GetManufacturerCode() As Short Implements IAWCTag.GetManufacturerCode
            Return CShort(Bits(8, 12))
        End Function

        Public Function GetPlantCode() As Short Implements IAWCTag.GetPlantCode
            Return CShort(Bits(20, 8))
        End Function

        Public Function GetStationId() As Short Implements IAWCTag.GetStationId
            Return CShort(Bits(28, 8))
        End Function

        Public Function GetShiftDate() As Date Implements IAWCTag.GetShiftDate
            Return ShiftDateOrigin.AddDays(Bits(36, 16))
        End Function

        Public Function GetShift() As Short Implements IAWCTag.GetShift
            Return CShort(Bits(52, 4))
        End Function

        Public Function GetSerialNumber() As Integer Implements IAWCTag.GetSerialNumber
            Return CInt(Bits(56, 24))
        End Function

        Public Function GetItemCode() As String Implements IAWCTag.GetItemCode
            Return Bits(80, 16).ToString("X4", CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function ToString() As String
            Return String.Concat(mBits.Select(Function(b) b.ToString("X2", CultureInfo.InvariantCulture)))
        End Function

    End Class

    Public NotInheritable Class Utils
        ''' <summary>The table that holds test data, where a test database is in use; Nothing otherwise.</summary>
        Public Shared DATABASE_tableNameForTestData As String = Nothing
    End Class

End Namespace

Namespace RenleTro.CabineTRACK.Lordezo

    ''' <summary>The reader interface's details of one read.</summary>
    Public Class ApplianceInfo
        Public AppId As Integer
        Public SubAppId As Integer
        Public AppName As String
        Public AntennaPort As Integer
        Public RSSI As Short
        Public ReadCount As Short
        Public Phase As Short
        Public FirstReadTime As DateTime
        Public FreqChan As Short
        Public Session As Short
        Public PC As Integer
    End Class

    ''' <summary>One observation of a tag at a station, as a station reports it in a TAGDATA message.</summary>
    Public Class TagObservation

        Public Enum ObservationType
            Unknown
            Processed
            Read
            Scrapped
            UnProcessed
            Rejected
            VOID
            Notated
            Audited
        End Enum

        Public Timestamp As DateTime
        Public TagId As String
        Public TagData As Object
        Public StationName As String
        Public ReaderId As Integer
        Public Antenna As Integer
        Public Direction As Short
        Public ObsType As ObservationType
        Public GroupId As String
        Public Location As String
        Public UserId As String
        Public LocationCode As String
        Public DefectCode As String
        Public Comment As String
        Public ProviderBasedScrap As Boolean
        Public Code3 As String
        Public Code4 As String
        Public ApplianceId As ApplianceInfo

        Public Sub New()
            Timestamp = DateTime.Now
        End Sub

        ''' <summary>
        ''' Builds the observation from a TAGDATA message: TAGID, Age_Millis (how long ago the tag
        ''' was read), StationName, ReaderId, Antenna, Direction, ObsType, GroupId, Location,
        ''' UserId, LocationCode, DefectCode, Comment, ProviderBasedScrap, Code3, Code4, and the
        ''' reader interface's AppId, SubAppId, AppName, AntennaPort, RSSI, ReadCount, Phase,
        ''' FirstReadTime, FreqChan, Session and PC (hexadecimal).
        ''' </summary>
        Public Sub New(ByVal XmlMsg As String)
            Dim doc As New XmlDocument With {.XmlResolver = Nothing}
            doc.LoadXml(XmlMsg)
            Dim root As XmlElement = doc.DocumentElement
            If root.Name <> "TAGDATA" Then Throw New FormatException("Not a TAGDATA message: " & root.Name)

            Dim text As Func(Of String, String) = Function(name) root.SelectSingleNode(name)?.InnerText
            Dim number As Func(Of String, Long) = Function(name) If(String.IsNullOrWhiteSpace(text(name)), 0, Long.Parse(text(name), CultureInfo.InvariantCulture))

            Timestamp = DateTime.Now.AddMilliseconds(-number("Age_Millis"))
            SetTagID(text("TAGID"))
            StationName = text("StationName")
            ReaderId = CInt(number("ReaderId"))
            Antenna = CInt(number("Antenna"))
            Direction = CShort(number("Direction"))
            If text("ObsType") IsNot Nothing Then ObsType = CType([Enum].Parse(GetType(ObservationType), text("ObsType"), True), ObservationType)
            GroupId = text("GroupId")
            Location = text("Location")
            UserId = text("UserId")
            LocationCode = text("LocationCode")
            DefectCode = text("DefectCode")
            Comment = text("Comment")
            ProviderBasedScrap = text("ProviderBasedScrap") IsNot Nothing AndAlso Boolean.Parse(text("ProviderBasedScrap"))
            Code3 = text("Code3")
            Code4 = text("Code4")

            If text("AppId") IsNot Nothing Then
                ApplianceId = New ApplianceInfo With {
                    .AppId = CInt(number("AppId")), .SubAppId = CInt(number("SubAppId")), .AppName = text("AppName"),
                    .AntennaPort = CInt(number("AntennaPort")), .RSSI = CShort(number("RSSI")), .ReadCount = CShort(number("ReadCount")),
                    .Phase = CShort(number("Phase")), .FreqChan = CShort(number("FreqChan")), .Session = CShort(number("Session")),
                    .PC = If(text("PC") Is Nothing, 0, Integer.Parse(text("PC"), NumberStyles.HexNumber, CultureInfo.InvariantCulture)),
                    .FirstReadTime = If(text("FirstReadTime") Is Nothing, Timestamp, DateTime.Parse(text("FirstReadTime"), CultureInfo.InvariantCulture))}
            End If
        End Sub

        ''' <summary>Sets the tag id text and decodes it into TagData where it is a 96-bit id.</summary>
        Public Sub SetTagID(ByVal HexTagId As String)
            TagId = If(HexTagId Is Nothing, Nothing, HexTagId.Trim().ToUpperInvariant())
            TagData = CALVENEX.CALVENEX96.TryParse(TagId)
        End Sub

        ''' <summary>The record type letter of the observation type; empty for Unknown.</summary>
        Public Function ObsTypeAsChar() As String
            Select Case ObsType
                Case ObservationType.Processed : Return "C"
                Case ObservationType.Read : Return "V"
                Case ObservationType.Scrapped : Return "S"
                Case ObservationType.UnProcessed : Return "U"
                Case ObservationType.Rejected : Return "R"
                Case ObservationType.VOID : Return "X"
                Case ObservationType.Notated : Return "N"
                Case ObservationType.Audited : Return "A"
                Case Else : Return ""
            End Select
        End Function

        Public Overrides Function ToString() As String
            Return String.Format(CultureInfo.InvariantCulture, "TagObservation: [TagId={0},Station={1},Reader={2},Antenna={3},Timestamp={4:yyyy-MM-dd HH:mm:ss.fff},Type={5}]",
                                 TagId, StationName, ReaderId, Antenna, Timestamp, ObsType)
        End Function

    End Class

End Namespace
