' Holds one tag read and decodes its identity fields from a CALVENEX96 tag through the GS1
' helpers. When no tag is given, the decoded fields get fixed defaults instead. Code1 and Code2
' expose the location and defect codes under the names the insert uses, and ToString gives the XML
' form written to the export file.
Imports RenleTro.RFID.EPCglobal
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.Lordezo
Imports RenleTro.CabineTRACK.Lordezo.Data
Imports RenleTro.Data

Namespace CabineTRACK_Host_App
''' <summary>
''' One tag read ready to save. Each public field feeds one parameter of the insert statement built
''' in RFIDExportDBManager.
''' </summary>
Public Class RFIDExportRecord

    Public TransactionId As Integer = 0
    Public MfrCode As Int16
    Public PlantCode As Int16
    Public StationId As Int16
    Public ShiftDate As Date
    Public Shift As Int16
    Public SerialNumber As Int32
    Public TimeStamp As Date
    Public RecordType As String
    Public ReadLocation As String
    Public ItemNumber As String
    Public GroupId As String
    Public LocationCode As String
    Public DefectCode As String
    Public Flag1 As Boolean
    Public UserId As String
    Public SentDate As Date

    Public Sub New()
        ' Void on purpose
    End Sub

    ''' <summary>
    ''' Leaves record type, read location, group and both codes as Nothing.
    ''' </summary>
    Public Sub New(ByVal TimeStamp As Date, ByVal TagId As CALVENEX96)
        Me.New(TimeStamp, TagId, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal TimeStamp As Date, ByVal TagId As CALVENEX96, ByVal RecordType As String, _
                   ByVal ReadLocation As String, ByVal GroupId As String, ByVal LocationCode As String, _
                   ByVal DefectCode As String)

        ' With a null tag every decoded field becomes zero and ShiftDate becomes 1/1/1980, so a
        ' record can still be built and saved.
        If (TagId IsNot Nothing) Then
            MfrCode = GS1.GetCompanyPrefix(TagId)
            PlantCode = GS1.GetOwnerCode(TagId)
            StationId = GS1.GetLocationCode(TagId)
            ShiftDate = GS1.GetShiftDate(TagId)
            Shift = GS1.GetFormatId(TagId)
            SerialNumber = GS1.GetSerNum(TagId)
        Else
            MfrCode = 0
            PlantCode = 0
            StationId = 0
            ShiftDate = #1/1/1980#
            Shift = 0
            SerialNumber = 0
        End If

        Me.TimeStamp = TimeStamp
        Me.RecordType = RecordType
        Me.ReadLocation = ReadLocation
        If TagId IsNot Nothing Then
            Me.ItemNumber = GS1.GetItemNumber(TagId)
        Else
            ' An empty string rather than Nothing, so the item number always has a value when
            ' there is no tag.
            Me.ItemNumber = ""
        End If

        Me.GroupId = GroupId
        Me.LocationCode = LocationCode
        Me.DefectCode = DefectCode

        Me.Flag1 = 0
        Me.UserId = Nothing
        ' Assigning Nothing gives the Date default value; InsertRFIDExportRecord overwrites it
        ' with the current time before saving.
        Me.SentDate = Nothing
    End Sub

    ''' <summary>
    ''' Returns the same value as the MfrCode field.
    ''' </summary>
    ReadOnly Property MfgCode() As Int16
        Get
            Return MfrCode
        End Get
    End Property

    ReadOnly Property Code1() As String
        Get
            Return LocationCode
        End Get
    End Property

    ReadOnly Property Code2() As String
        Get
            Return DefectCode
        End Get
    End Property

    ''' <summary>
    ''' This XML text is what the manager writes to file, both for its direct record logging and
    ''' inside its contingency message.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return SerializationExtensions.ToXml(Me)
    End Function

End Class
End Namespace
