' Runs a manager thread that keeps an in-memory list of stations in step with the station table in
' the database and processes the objects that connected stations send back. InitManager loads the
' stations and starts two listeners. Each accepted connection is matched to a station by its
' remote IP address and handed to that station's StationControl, which receives the shared
' mDataQueue. ThreadMain then drains that queue, reloads the station list when UpdateStationList
' signals it, and stops on the inherited ShutdownEvent. Tag observations go to the database and an
' RFID export record, and status events update the station, write log lines and send an e-mail
' notification.
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets

Imports RenleTro.Data
Imports RenleTro.NAAP
Imports RenleTro.Logger
Imports RenleTro.Threading
Imports RenleTro.Utility
Imports RenleTro.CabineTRACK
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.Lordezo


Namespace CabineTRACK_Host_App
Public Class StationManager
    Inherits ThreadManager

    '===================================================================================================================================================================================
    '= Class Level Data ================================================================================================================================================================

    '==============================================================================
    '====== Class (Instance) Data =================================================
    '==============================================================================
    Protected mShutdownInProgress As Boolean
    ''' <summary>
    ''' Taken from DBManager when the thread starts and cleared at shutdown; it supplies the station
    ''' list and stores tag observations.
    ''' </summary>
    Protected mDBMgr As DBManager
    ''' <summary>
    ''' One entry per configured station, matched by its configured IP address string. The list
    ''' object is also the lock shared by the accept callbacks and the manager thread.
    ''' </summary>
    Protected mStnInfoList As List(Of StationInfo) = New List(Of StationInfo)
    ''' <summary>
    ''' Accepts raw sockets on ListenPort + 1, each wrapped as StationCommXml.
    ''' </summary>
    Protected mTcpListener As TcpListener
    ''' <summary>
    ''' Accepts sessions on ListenPort, each wrapped as StationCommNAAPv2.
    ''' </summary>
    Protected mNAAPListener As Listener
    ''' <summary>
    ''' Created already set, so the first pass of the loop reloads the station list once right after
    ''' start-up.
    ''' </summary>
    Protected mUpdateStationList As ManualResetEvent
    ''' <summary>
    ''' Every StationControl is given this queue, and ThreadMain takes from it one object at a time.
    ''' It also serves as a wait handle that wakes the thread.
    ''' </summary>
    Protected mDataQueue As BlockingQueue(Of Object)

    '==============================================================================
    '====== Class (shared) Data ===================================================
    '==============================================================================
    Protected Shared mStnMgr As StationManager = New StationManager


    '===================================================================================================================================================================================
    '= Methods =========================================================================================================================================================================

    '==============================================================================
    '====== Shared Public Interface ===============================================
    '==============================================================================
    Public Shared Function GetInstance() As StationManager

        ' The single instance is created when the class is first used, so all callers share one
        ' manager.
        Return mStnMgr

    End Function

    Public Sub UpdateStationList()

        ' Only signals the manager thread; the reload runs later in ResetAllStations, so the
        ' caller never waits on the database.
        mUpdateStationList.Set()

    End Sub

    '==============================================================================
    '====== Instance Public Interface =============================================
    '==============================================================================
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Station Manager Thread"
        End Get
    End Property

    ''' <summary>
    ''' Every event in this class is raised on the manager thread. The ones from ResetAllStations
    ''' and RemoveAllStations fire while the list lock is held.
    ''' </summary>
    Public Event StationAdded As StationUpdateDelegate
    Public Event StationModified As StationUpdateDelegate
    Public Event StationRemoved As StationUpdateDelegate

    ''' <summary>
    ''' Raised only when a status event flips the on-line flag. StationStatusChanged covers the
    ''' enabled, running and reader flags.
    ''' </summary>
    Public Event StationConnectionStatusChanged As StationConnectionStatusChangedDelegate
    Public Event StationStatusChanged As StationStatusChangedDelegate


    '==============================================================================
    '====== Instance Protected Interface ==========================================
    '==============================================================================
    Protected Overrides Sub ThreadMain()

        Utility.SetThreadName(Me)
        InitManager()

        Dim WaitAny(0 To 2) As Threading.WaitHandle
        WaitAny(0) = mDataQueue
        WaitAny(1) = mUpdateStationList
        WaitAny(2) = ShutdownEvent

        While True
            ' Priority is fixed: a queued packet first, then a pending reload, then shutdown. A
            ' steady stream of packets therefore delays reloads and shutdown.
            If mDataQueue.HasItem Then
                OnDataPacketReceived(mDataQueue.DeQueue())
            ElseIf mUpdateStationList.WaitOne(30, 0) Then
                mUpdateStationList.Reset()
                ResetAllStations()
            Else
                ' Shutdown is checked only when the queue is empty and no reload is pending, so
                ' packets already queued are handled before the thread exits.
                If ShutdownEvent.WaitOne(0, 0) Then Exit While
                ' Blocks until a packet, a reload request or shutdown arrives; the loop then
                ' re-checks them in priority order.
                WaitHandle.WaitAny(WaitAny)
            End If
        End While

        ' Runs on this thread after the loop ends, so no packet handling overlaps with teardown.
        ShutdownManager()
        Utility.ClearThreadName(Me)

    End Sub

    Protected Sub InitManager()

        mDBMgr = DBManager.GetInstance()
        ' Cleared for a thread that starts again after a shutdown.
        mShutdownInProgress = False

        Log(LogLevel.Debug, "StationManager.InitializeComm()")
        mDataQueue = New BlockingQueue(Of Object)(512)
        ' Stations are loaded before either listener starts, so the first connections can already
        ' be matched.
        mUpdateStationList = New ManualResetEvent(True)

        InitializeAllStations()

        mNAAPListener = New Listener(System.Net.IPAddress.Any, CInt(App.Configuration.ListenPort))
        mNAAPListener.Listen()
        ' The listener is passed as the state object; the callback casts it back and re-arms the
        ' accept itself.
        mNAAPListener.BeginAcceptSession(New AsyncCallback(AddressOf mNAAPListener_AsyncCallback), mNAAPListener)

        ' Raw sockets use the next port after the session listener; with ListenPort 5000 they
        ' arrive on 5001.
        mTcpListener = New TcpListener(System.Net.IPAddress.Any, CInt(App.Configuration.ListenPort) + 1)
        mTcpListener.Start()
        ' Each completed accept calls mTcpListener_AsyncCallback, which starts the next accept, so
        ' one accept is outstanding at a time.
        mTcpListener.BeginAcceptSocket(New AsyncCallback(AddressOf mTcpListener_AsyncCallback), mTcpListener)


    End Sub

    Protected Sub ShutdownManager()

        ' Set before the listeners stop, so accept callbacks that complete during the stop return
        ' at once.
        mShutdownInProgress = True

        mNAAPListener.StopListening()
        mTcpListener.Stop()

        ' Controllers are stopped before their entries are removed, so StationRemoved handlers see
        ' stations whose controllers have already stopped.
        CloseAllStations()
        RemoveAllStations()

        Log(LogLevel.Debug, "StationManager.ShutdownComm()")

        mDBMgr = Nothing

    End Sub

    ''' <summary>
    ''' Finishes one raw-socket accept and starts the next one. Two separate Try blocks keep a
    ''' failed connection from ending the accept chain.
    ''' </summary>
    Protected Sub mTcpListener_AsyncCallback(ByVal ar As System.IAsyncResult)

        If mShutdownInProgress Then Exit Sub

        Dim Listener As TcpListener = TryCast(ar.AsyncState, TcpListener)
        If Listener IsNot Nothing Then
            If Listener.Server IsNot Nothing Then
                ' An unbound or missing socket means the listener has stopped; the callback then
                ' neither ends the accept nor starts another.
                If Listener.Server.IsBound Then
                    'Catch any bad data from the session to avoid crashing 
                    Try
                        Dim Session As Socket = Listener.EndAcceptSocket(ar)
                        ' Any exception from the accept or the wrapper is logged, and the next
                        ' accept below still runs.
                        NewStationControl(New StationCommXml(Session))
                    Catch Ex As Exception
                        Log(LogLevel.Warning, "StationManager.mTcpListener_AsyncCallback: Exception during negotiation '{0}'.", Ex)
                    End Try

                    'Make sure that we keep accepting sockets to avoid crashing
                    Try

                        'Start accepting a new socket
                        Listener.BeginAcceptSocket(New AsyncCallback(AddressOf mTcpListener_AsyncCallback), mTcpListener)

                    Catch Ex As Exception
                        Log(LogLevel.Warning, "StationManager.mTcpListener_AsyncCallback: Exception during negotiation '{0}'.", Ex)
                    End Try

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as the raw-socket callback, but for NAAP sessions on the main listen port.
    ''' </summary>
    Protected Sub mNAAPListener_AsyncCallback(ByVal ar As System.IAsyncResult)

        If mShutdownInProgress Then Exit Sub

        Dim Listener As Listener = TryCast(ar.AsyncState, Listener)
        If Listener IsNot Nothing Then
            If Listener.Server IsNot Nothing Then
                If Listener.Server.IsBound Then
                    'Catch any bad data from the session to avoid crashing 
                    Try
                        Dim Session As Session
                        Session = Listener.EndAcceptSession(ar)
                        ' The session is wrapped as a version-2 station comm before matching.
                        NewStationControl(New StationCommNAAPv2(Session))
                    Catch Ex As Exception
                        Log(LogLevel.Warning, "StationManager.mNAAPListener_AsyncCallback: Exception during negotiation '{0}'.", Ex)
                    End Try

                    'Make sure that we keep accepting sessions to avoid crashing
                    Try

                        'Start accepting a new session
                        Listener.BeginAcceptSession(New AsyncCallback(AddressOf mNAAPListener_AsyncCallback), Listener)

                    Catch Ex As Exception
                        Log(LogLevel.Warning, "StationManager.mNAAPListener_AsyncCallback: Exception during negotiation '{0}'.", Ex)
                    End Try

                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Connects an accepted link to its station; links from addresses without a station are shut
    ''' down.
    ''' </summary>
    Protected Sub NewStationControl(ByVal StnComm As StationComm)
        'Try receiving all the data
        Try

            ' The remote IP address is the only key used to pick the station.
            Dim Name As String = StnComm.RemoteIPAddress
            Dim StnInfo As StationInfo = LookupStationByIPAddress(Name)

            'Find the matching station
            If StnInfo IsNot Nothing Then
                Log(LogLevel.Debug, "StationManager.ReceiveComm(); Connection from Station[{0}]: '{1}'", StnInfo.StnConfig.Name, Name)

                ' A station that reconnects keeps its existing controller, which is handed the new
                ' comm object; only the first connection creates and starts a controller. The list
                ' lock makes the check and the set one step for connections on both ports.
                SyncLock mStnInfoList
                    If StnInfo.StnCtrl IsNot Nothing Then
                        StnInfo.StnCtrl.SetStationComm(StnComm)
                    Else

                        ' The controller gets mDataQueue, so everything it produces reaches
                        ' ThreadMain.
                        StnInfo.StnCtrl = New StationControl(StnComm, StnInfo.StnConfig, mDataQueue)
                        StnInfo.StnCtrl.Start()

                    End If
                End SyncLock

            Else
                'Close the connection if it does not match a station registered in the database
                StnComm.Shutdown()
            End If
        Catch Ex As Exception
            'Catch and log anything that goes wrong
            Log(LogLevel.Warning, "StationManager.NewStationControl(): There was an exception during connection negotiation '{0}'.", Ex)
            'Overlooked Exception
        End Try


    End Sub

    ''' <summary>
    ''' Builds the station list at start-up and raises StationAdded for each entry.
    ''' </summary>
    Protected Sub InitializeAllStations()
        'Try initializing all stations
        Try

            ' If this call throws, the field keeps its earlier list. If a later step throws, the
            ' stations added so far stay in the new list.
            Dim Lst As List(Of StationConfig) = mDBMgr.GetStationList()
            mStnInfoList = New List(Of StationInfo)


            For Each StnCfg As StationConfig In Lst

                Dim newStnInfo As StationInfo = CreateStationInfo(StnCfg)

                mStnInfoList.Add(newStnInfo)

                RaiseEvent StationAdded(newStnInfo)

            Next

        Catch Ex As Exception
            Log(LogLevel.Warning, "StationManager.InitializeAllStations(); Exception '{0}'.", Ex)
            'Overlooked Exception
        End Try

    End Sub

    Protected Sub ResetAllStations()
        'Try updating all stations
        Try

            SyncLock mStnInfoList

                Dim Lst As List(Of StationConfig) = mDBMgr.GetStationList()
                Dim ExtraStnLst As List(Of StationInfo) = New List(Of StationInfo)

                For Each StnInfo As StationInfo In mStnInfoList
                    Dim weHadIt As Boolean = False
                    For Each StnCfg As StationConfig In Lst
                        ' Exact string comparison, so the same address written differently counts
                        ' as a different station.
                        If StnCfg.IPAddress = StnInfo.StnConfig.IPAddress Then

                            ' Uses StationConfig's own = operator. When it holds, the name,
                            ' description and alias are copied, the controller is updated and
                            ' StationModified is raised. Otherwise the station still counts as
                            ' matched but nothing changes.
                            If StnCfg = StnInfo.StnConfig Then

                                StnInfo.StnConfig.Name = StnCfg.Name
                                StnInfo.StnConfig.Description = StnCfg.Description
                                StnInfo.StnConfig.StationAlias = StnCfg.StationAlias

                                If StnInfo.StnCtrl IsNot Nothing Then
                                    StnInfo.StnCtrl.UpdateStationConfig(StnInfo.StnConfig)
                                End If

                                RaiseEvent StationModified(StnInfo)

                            End If

                            weHadIt = True
                            Exit For
                        End If
                    Next
                    ' Unmatched entries are only collected here, because removing from
                    ' mStnInfoList while enumerating it would break the For Each.
                    If Not weHadIt Then ExtraStnLst.Add(StnInfo)
                Next

                'First Remove all the extra Stations
                For Each StnInfo As StationInfo In ExtraStnLst

                    If StnInfo.StnCtrl IsNot Nothing Then
                        ' The controller is stopped before the entry leaves the list, so no
                        ' controller stays running for a removed station.
                        StnInfo.StnCtrl.Stop()
                        StnInfo.StnCtrl = Nothing
                    End If

                    mStnInfoList.Remove(StnInfo)
                    RaiseEvent StationRemoved(StnInfo)

                Next

                'Add the new stations that don't exist
                For Each StnCfg As StationConfig In Lst

                    ' Checked against the list as it is after removals, so only addresses new to
                    ' the database are added.
                    Dim WeHaveThisStation As Boolean = False
                    For Each StnInfo As StationInfo In mStnInfoList

                        If StnCfg.IPAddress = StnInfo.StnConfig.IPAddress Then
                            WeHaveThisStation = True
                            Exit For
                        End If

                    Next

                    If Not WeHaveThisStation Then

                        Dim newStnInfo As StationInfo = CreateStationInfo(StnCfg)
                        mStnInfoList.Add(newStnInfo)
                        RaiseEvent StationAdded(newStnInfo)

                    End If

                Next

            End SyncLock

        Catch Ex As Exception
            Log(LogLevel.Warning, "StationManager.UpdateStationInfo(): Exception '{0}'.", Ex)
            'Overlooked Exception
        End Try

    End Sub

    ''' <summary>
    ''' A single point for building entries; both the start-up load and the reload use it.
    ''' </summary>
    Protected Function CreateStationInfo(ByVal StnCfg As StationConfig) As StationInfo
        Return New StationInfo(StnCfg)
    End Function

    Protected Sub CloseAllStations()
        'Try closing all stations
        Try

            SyncLock mStnInfoList

                ' Entries stay in the list with stopped controllers; RemoveAllStations empties the
                ' list afterwards.
                For Each StnInfo As StationInfo In mStnInfoList

                    If StnInfo.StnCtrl IsNot Nothing Then
                        Log(LogLevel.Info, "StationManager.CloseAllStations(): Disconnecting station '{0}'.", StnInfo.StnCtrl.Name)
                        StnInfo.StnCtrl.Stop()
                    End If
                Next

            End SyncLock

        Catch Ex As Exception
            Log(LogLevel.Warning, "StationManager.CloseAllStations(): Exception '{0}'.", Ex)
            'Overlooked Exception
        End Try

    End Sub

    Protected Sub RemoveAllStations()

        SyncLock mStnInfoList

            ' StationRemoved is raised before each RemoveAt(0), so handlers still find the station
            ' in the list.
            While mStnInfoList.Count > 0

                RaiseEvent StationRemoved(mStnInfoList(0))
                mStnInfoList.RemoveAt(0)

            End While

        End SyncLock

    End Sub

    ''' <summary>
    ''' Returns the station whose configured address equals the normalized address, or Nothing.
    ''' </summary>
    Protected Function LookupStationByIPAddress(ByVal IPAdrs As String) As StationInfo

        Try

            'Normalize the address
            Try
                ' Only the incoming address is normalized. Stored addresses are compared exactly
                ' as configured.
                IPAdrs = IPAddress.Parse(IPAdrs).ToString
            Catch Ex As Exception
                IPAdrs = IPAddress.None.ToString
            End Try

            'Try to find the station by address
            SyncLock mStnInfoList

                For Each StnInfo As StationInfo In mStnInfoList
                    If StnInfo.StnConfig.IPAddress = IPAdrs Then
                        ' Returning inside SyncLock still releases the lock.
                        Return StnInfo
                    End If
                Next

            End SyncLock

        Catch Ex As Exception
            Log(LogLevel.Warning, "StationManager.LookupStationByIPAddress(): Exception '{0}'.", Ex)
            'Overlooked Exception
        End Try

        'If not found, return nothing.
        Return Nothing

    End Function

    ''' <summary>
    ''' Routes each queued object by its run-time type, and anything unrecognized goes to the
    ''' warning log. Exceptions from the handlers are logged here so the manager loop keeps running.
    ''' </summary>
    Protected Sub OnDataPacketReceived(ByVal DataPkt As Object)

        If DataPkt Is Nothing Then Exit Sub

        Try
            Select Case True
                Case TypeOf DataPkt Is Lordezo.TagObservation
                    OnTagObservation(CType(DataPkt, Lordezo.TagObservation))

                Case TypeOf DataPkt Is StationStatusEvent
                    OnStationStatusEvent(CType(DataPkt, StationStatusEvent))

                Case Else
                    OnUnknownDataPacket(DataPkt)

            End Select

        Catch Ex As Exception
            Log(LogLevel.Warning, "StationManager.OnDataPacketReceived(): Exception '{0}'.", Ex)
            'Overlooked Exception
        End Try

    End Sub

    ''' <summary>
    ''' LogTagObservation catches its own errors, so the export record is still inserted when the
    ''' database insert failed.
    ''' </summary>
    Protected Sub OnTagObservation(ByVal TagObs As Lordezo.TagObservation)

        If TagObs Is Nothing Then Exit Sub

        Try

            'Log the tag observation
            LogTagObservation(TagObs)
            RFIDExportDBManager.GetInstance().InsertRFIDExportRecord(TryConvertTagObservationToRFIDExportRecord(TagObs))

        Catch Ex As Exception
            Log(LogLevel.Warning, "StationManager.OnTagObservation(): Exception '{0}'.", Ex)
            'Overlooked Exception
        End Try

    End Sub

    ''' <summary>
    ''' Status events for addresses with no station are ignored: nothing is stored, logged, raised
    ''' or e-mailed.
    ''' </summary>
    Protected Sub OnStationStatusEvent(ByVal StnStatusEvent As StationStatusEvent)

        If StnStatusEvent Is Nothing Then Exit Sub

        Try

            Dim StnInfo = LookupStationByIPAddress(StnStatusEvent.StnConfig.IPAddress)

            If StnInfo IsNot Nothing Then

                ' The station keeps the latest status, so event handlers read the new values from
                ' StnInfo.
                StnInfo.StnStatus = StnStatusEvent.NewStatus

                LogStationStatusEvent(StnStatusEvent)

                ' Enabled, running and reader changes share one event; a connection change raises
                ' its own event below. Both can fire for the same status event.
                If StnStatusEvent.IsEnabledChanged Or StnStatusEvent.IsRunningChanged Or StnStatusEvent.ReaderOnLineChanged Then
                    RaiseEvent StationStatusChanged(StnInfo)
                End If

                If StnStatusEvent.IsOnLineChanged Then RaiseEvent StationConnectionStatusChanged(StnInfo)

                ' Sent for every status event of a known station, subject to the e-mail setting.
                SendStatusChangedEmail(StnStatusEvent)

            End If


        Catch Ex As Exception
            Log(LogLevel.Warning, "StationManager.OnStationStatus(); Exception '{0}'.", Ex)
            'Overlooked Exception
        End Try

    End Sub

    Protected Sub OnUnknownDataPacket(ByVal DataPkt As Object)

        If DataPkt Is Nothing Then Exit Sub

        Try

            Dim DataPktStr As String = DataPkt.ToString
            ' Long text is cut to its first 32 characters; a 50-character string logs only its
            ' first 32.
            If DataPktStr.Length > 32 Then DataPktStr = DataPktStr.Substring(0, 32)
            Log(LogLevel.Warning, "StationManager.ManagerOnDataPacketReceived(); Unknown Data Packet '{0}' Object of Type '{1}'", DataPktStr, DataPkt.GetType().Name)

        Catch Ex As Exception
            Log(LogLevel.Warning, "StationManager.ManagerOnDataPacketReceived(): Exception '{0}'.", Ex)
            'Overlooked Exception
        End Try

    End Sub

    Protected Sub LogTagObservation(ByVal TagObs As Lordezo.TagObservation)

        If TagObs Is Nothing Then Exit Sub

        'Try logging the tag observation
        Try

            ' Static locals keep their values between calls on this instance. They hold the time
            ' of the last reconnect attempt and the logging flag that TryDBConnect updates by
            ' reference.
            Static [When] As DateTime = DateTime.MinValue
            Static ResetNext As Boolean = True

            If Not mDBMgr.IsConnected Then
                ' A failed or skipped reconnect does not stop the insert below; its exception is
                ' logged instead.
                TryDBConnect("StationManager.LogTagObservation()", mDBMgr, NaapUtils.IPAddrPort(Net.IPAddress.Loopback), ResetNext, [When])
            End If

            'Log the tag observation
            mDBMgr.InsertTagObservation(TagObs)

        Catch Ex As Exception
            Log(LogLevel.Warning, "StationManager.LogTagObservation(): Exception '{0}'.", Ex)
            'Overlooked Exception
        End Try

    End Sub

    Protected Function TryConvertTagObservationToRFIDExportRecord(ByVal TagObs As Lordezo.TagObservation) As RFIDExportRecord

        If TagObs Is Nothing Then Return Nothing

        Try
            ' TryCast gives Nothing for tag data that is not CALVENEX96; the record is still built
            ' with that value.
            Dim ExportRecord As RFIDExportRecord = New RFIDExportRecord(TagObs.Timestamp, TryCast(TagObs.TagData, CALVENEX96))

            ExportRecord.ReadLocation = ComposeReadLocation(TagObs)
            ' Uses the observation's own letter mapping rather than ConvertObsTypeToRecordType.
            ExportRecord.RecordType = TagObs.ObsTypeAsChar
            ExportRecord.GroupId = TagObs.GroupId
            ExportRecord.LocationCode = TagObs.LocationCode
            ExportRecord.DefectCode = TagObs.DefectCode
            ExportRecord.Flag1 = TagObs.ProviderBasedScrap
            ExportRecord.UserId = TagObs.UserId

            Return ExportRecord

        Catch Ex As Exception

            Log(LogLevel.Warning, "StationManager.TryConvertTagObservationToTagEvent(): Exception '{0}'.", Ex)
            Return Nothing
            'Overlooked Exception

        End Try

    End Function

    ''' <summary>
    ''' The station name is padded with three spaces and cut to three characters, then the last
    ''' digit of the reader and antenna is added. Name "AB", reader 12 and antenna 3 give "AB 23";
    ''' "ASSEMBLY", 1 and 4 give "ASS14". A negative id adds a minus sign and makes the text longer.
    ''' </summary>
    Private Function ComposeReadLocation(ByVal TagObs As Lordezo.TagObservation) As String

        'Convert the station name, Reader ID and Antenna into the reader location
        Return (TagObs.StationName & "   ").Substring(0, 3) & (TagObs.ReaderId Mod 10).ToString & (TagObs.Antenna Mod 10).ToString

    End Function

    <Obsolete("Redundant Function: TagObservation.ObsTypeAsChar()")> _
    Protected Function ConvertObsTypeToRecordType(ByVal ObsType As Lordezo.TagObservation.ObservationType) As String

        Select Case ObsType
            Case Lordezo.TagObservation.ObservationType.Processed : Return "C"
            Case Lordezo.TagObservation.ObservationType.Read : Return "V"
            Case Lordezo.TagObservation.ObservationType.Scrapped : Return "S"
            Case Lordezo.TagObservation.ObservationType.UnProcessed : Return "U"
            Case Lordezo.TagObservation.ObservationType.Rejected : Return "R"
            Case Lordezo.TagObservation.ObservationType.VOID : Return "X"
            Case Lordezo.TagObservation.ObservationType.Notated : Return "N"
            Case Lordezo.TagObservation.ObservationType.Audited : Return "A"
            Case Lordezo.TagObservation.ObservationType.Unknown : Return ""
            ' Unknown gives an empty string, and any value not listed falls back to "C".
            Case Else : Return "C"
        End Select

    End Function

    ''' <summary>
    ''' Throttles reconnects: at most one attempt per 180 seconds while the connection is down.
    ''' ResetNext limits logging so that after a failed attempt, later attempts log nothing until a
    ''' connection succeeds or is found up.
    ''' </summary>
    Private Function TryDBConnect(ByVal fname As String, ByVal DBMgr As SqlConnectionManager, ByVal AuditFlag As String, _
                                  ByRef ResetNext As Boolean, ByRef [When] As DateTime) As Boolean

        Dim Connected As Boolean

        If Not DBMgr.IsConnected Then

            If ResetNext Then
                Log(LogLevel.Info, "{0}.TryDBConnect(): Trying to reconnect to the database.", fname)
            End If

            ' When starts at DateTime.MinValue, so the span is huge on the first call and the
            ' first attempt runs at once.
            Dim Span As TimeSpan = Date.Now.Subtract([When])

            If Span.TotalSeconds > 180 Then

                DBMgr.TryConnection(AuditFlag)
                Connected = DBMgr.IsConnected

                If ResetNext Then
                    If Connected Then
                        Log(LogLevel.Info, "{0}.TryDBConnect(): DBMgr.IsConnected 'True'", fname)
                    Else
                        Log(LogLevel.Info, "{0}.TryDBConnect(): DBMgr.IsConnected 'False'", fname)
                    End If
                End If
                ' A failure clears the flag, so retries 180 seconds later run without log lines; a
                ' success sets it again.
                ResetNext = Connected

                [When] = System.DateTime.Now

            End If

        Else
            ' Finding the connection up re-arms logging for the next outage.
            ResetNext = True
        End If

    End Function


    ''' <summary>
    ''' Writes one Info line for each changed flag, so one event can produce up to four lines.
    ''' </summary>
    Protected Sub LogStationStatusEvent(ByVal StnStatusEvent As StationStatusEvent)

        Dim Msg As String

        If StnStatusEvent.IsOnLineChanged Then
            If StnStatusEvent.NewStatus.IsOnLine Then
                Msg = String.Format("Station {0} on line.", StnStatusEvent.StnConfig.Name)
            Else
                Msg = String.Format("Station {0} off line.", StnStatusEvent.StnConfig.Name)
            End If
            Log(LogLevel.Info, Msg)
        End If

        If StnStatusEvent.IsEnabledChanged Then
            If StnStatusEvent.NewStatus.IsEnabled Then
                Msg = String.Format("Station {0} is Enabled.", StnStatusEvent.StnConfig.Name)
            Else
                Msg = String.Format("Station {0} is Disabled.", StnStatusEvent.StnConfig.Name)
            End If
            Log(LogLevel.Info, Msg)
        End If

        If StnStatusEvent.IsRunningChanged Then
            If StnStatusEvent.NewStatus.IsRunning Then
                Msg = String.Format("Station {0} is Running.", StnStatusEvent.StnConfig.Name)
            Else
                Msg = String.Format("Station {0} is Stopped.", StnStatusEvent.StnConfig.Name)
            End If
            Log(LogLevel.Info, Msg)
        End If

        If StnStatusEvent.ReaderOnLineChanged Then
            If StnStatusEvent.NewStatus.ReaderIsOnLine Then
                Msg = String.Format("Reader attached to station {0} is on line.", StnStatusEvent.StnConfig.Name)
            Else
                Msg = String.Format("Reader attached to station {0} is off line.", StnStatusEvent.StnConfig.Name)
            End If
            Log(LogLevel.Info, Msg)
        End If

    End Sub

    Protected Sub SendStatusChangedEmail(ByVal StnStatusEvent As StationStatusEvent)

        If App.Configuration.Email_Enabled Then
            Dim Str As New Text.StringBuilder

            Str.AppendLine("Station status has been modified.")

            Str.AppendLine()
            Str.AppendLine("Station name: " & StnStatusEvent.StnConfig.Name)
            Str.AppendLine("Station description: " & StnStatusEvent.StnConfig.Description)
            Str.AppendLine()
            ' All four lines are always listed, and an asterisk marks the ones whose flag changed
            ' in this event. For example, going off line gives "*Station connection: Off line"
            ' while the other lines start with a space.
            Str.AppendLine(CStr(IIf(StnStatusEvent.IsOnLineChanged, "*", " ")) & "Station connection: " & CStr(IIf(StnStatusEvent.NewStatus.IsOnLine, "On line", "Off line")))
            Str.AppendLine(CStr(IIf(StnStatusEvent.IsEnabledChanged, "*", " ")) & "Station state: " & CStr(IIf(StnStatusEvent.NewStatus.IsEnabled, "Enabled", "Disabled")))
            Str.AppendLine(CStr(IIf(StnStatusEvent.IsRunningChanged, "*", " ")) & "Station activity: " & CStr(IIf(StnStatusEvent.NewStatus.IsRunning, "Running", "Stopped")))
            Str.AppendLine(CStr(IIf(StnStatusEvent.ReaderOnLineChanged, "*", " ")) & "Reader connection: " & CStr(IIf(StnStatusEvent.NewStatus.ReaderIsOnLine, "On line", "Off line")))
            Str.AppendLine()
            Str.AppendLine(Date.Now.ToString)
            EmailSender.SendNotification(Str.ToString)

        End If

    End Sub

    ''' <summary>
    ''' All three delegate types take the affected StationInfo, whose fields already hold the new
    ''' state when the event fires.
    ''' </summary>
    Public Delegate Sub StationConnectionStatusChangedDelegate(ByVal StnInfo As StationInfo)
    Public Delegate Sub StationStatusChangedDelegate(ByVal StnInfo As StationInfo)
    Public Delegate Sub StationUpdateDelegate(ByVal StnInfo As StationInfo)

End Class
End Namespace
