' Holds one RFID tag event for export, with the tag identity, event time, type, read location,
' codes, user and send time. The full constructor copies the identity and item code from an
' IAWCTag, or uses zeros and an empty item when no tag is given. The short constructor leaves the
' text fields as Nothing. Code1 and Code2 expose LocationCode and DefectCode under the names
' RFIDExportDBManager inserts. ToString gives the one-line text used in trace and fallback files.
Option Explicit On
Option Strict On

Namespace CabineTRACK_Host_App
Public Class RFIDExportRecord
    ''' <summary>
    ''' No constructor sets TransactionId and the insert does not include it; it only appears in
    ''' ToString.
    ''' </summary>
    Public TransactionId As Integer = 0
    Public MfrCode, PlantCode As Short
    Public StationId As Short
    Public ShiftDate As Date
    Public Shift As Short
    Public SerialNumber As Integer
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

    Sub New()
    End Sub

    Sub New(ByVal TimeStamp As Date, ByVal TagId As RenleTro.CabineTRACK.CALVENEX.IAWCTag)
        ' Passes Nothing for RecordType, ReadLocation, GroupId, LocationCode and DefectCode.
        Me.New(TimeStamp, TagId, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Sub New(ByVal TimeStamp As Date, ByVal TagId As RenleTro.CabineTRACK.CALVENEX.IAWCTag, _
            ByVal RecordType As String, ByVal ReadLocation As String, _
            ByVal GroupId As String, ByVal LocationCode As String, _
            ByVal DefectCode As String)

        If (TagId IsNot Nothing) Then
            MfrCode = TagId.GetManufacturerCode()
            PlantCode = TagId.GetPlantCode()
            StationId = TagId.GetStationId()
            ShiftDate = TagId.GetShiftDate()
            Shift = TagId.GetShift()
            SerialNumber = TagId.GetSerialNumber()
        Else
            MfrCode = 0
            PlantCode = 0
            StationId = 0
            ' Nothing for a Date is its default value, 1 January of year 1, which ToString then
            ' prints as that short date.
            ShiftDate = Nothing
            Shift = 0
            SerialNumber = 0
        End If

        Me.TimeStamp = TimeStamp
        Me.RecordType = RecordType
        Me.ReadLocation = ReadLocation

        If (TagId IsNot Nothing) Then
            ItemNumber = TagId.GetItemCode()
        Else
            ' Without a tag the item is an empty string, unlike the other text fields, which stay
            ' Nothing.
            ItemNumber = ""
        End If

        Me.GroupId = GroupId
        Me.LocationCode = LocationCode
        Me.DefectCode = DefectCode
        Flag1 = False
        UserId = Nothing
        ' SentDate stays at its default until InsertRFIDExportRecord stamps it with the current
        ' time.
        SentDate = Nothing
    End Sub

    ' These are here to make it easier to replace
    ' CustomTagTransaction with this class.
    Public ReadOnly Property MfgCode() As Short
        Get
            Return MfrCode
        End Get
    End Property

    Public ReadOnly Property Code1() As String
        Get
            Return LocationCode
        End Get
    End Property

    Public ReadOnly Property Code2() As String
        Get
            Return DefectCode
        End Get
    End Property

#Region "ToString"
    ''' <summary>
    ''' Flag1, UserId, SentDate and DefectCode are left out. "Shift=" shows the short ShiftDate
    ''' followed by the shift number in parentheses. "Code=" shows only LocationCode.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("RFIDExportRecord: [TransactionId={0},Mfr={1},Plant={2},StationId={3},Shift={4}({5}),SN={6},TimeStamp={7},RecordType={8},ReadLocation={9},ItemNumber={10},GroupId={11},Code={12}]", _
                             Me.TransactionId, Me.MfrCode, Me.PlantCode, Me.StationId, _
                             Me.ShiftDate.ToShortDateString(), Me.Shift, Me.SerialNumber, Me.TimeStamp.ToString(), _
                             Me.RecordType, Me.ReadLocation, Me.ItemNumber, Me.GroupId, Me.LocationCode)
    End Function
#End Region
End Class
End Namespace
