' Tracks per-station status flags and relays station-manager events through a single
' thread-managed object. StationStatus holds uptime and four on/off flags, and compares instances
' by value. StationStatusEvent diffs an old and a new status into per-flag change markers.
' SystemManager's worker thread gets the StationManager instance, hooks its five events once,
' starts it, blocks until ExitEvent is set, then stops it. Callers subscribe to SystemManager's
' events, which re-raise each StationManager event with the same StationInfo argument.
Imports RenleTro

Namespace CabineTRACK_Host_App

    <DebuggerDisplay("{ToString(),nq}")>
    Public Class StationStatus

        Public Const MAX_EMS_NODES = 4

        Public UpTime As TimeSpan

        Public IsOnLine As Boolean
        Public IsEnabled As Boolean
        Public IsRunning As Boolean
        Public ReaderIsOnLine As Boolean

        ''' <summary>
        ''' Overwrites every field of this instance with the argument's values, so the argument must
        ''' not be Nothing; the two objects stay separate afterward.
        ''' </summary>
        Public Sub Copy(ByVal StnStatus As StationStatus)
            Me.UpTime = StnStatus.UpTime
            Me.IsOnLine = StnStatus.IsOnLine
            Me.IsEnabled = StnStatus.IsEnabled
            Me.IsRunning = StnStatus.IsRunning
            Me.ReaderIsOnLine = StnStatus.ReaderIsOnLine
        End Sub

        ''' <summary>
        ''' Puts the status back into the state of a freshly constructed instance: zero uptime and
        ''' all flags False.
        ''' </summary>
        Public Sub Reset()
            Me.UpTime = TimeSpan.Zero
            Me.IsOnLine = False
            Me.IsEnabled = False
            Me.IsRunning = False
            Me.ReaderIsOnLine = False
        End Sub

        ''' <summary>
        ''' UpTime is left out of the text, so two statuses that differ only in uptime display the
        ''' same even though Compare treats them as different.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format(
                "Online: {0}, " &
                      "Enabled: {1}, " &
                      "Running: {2}, " &
                      "ScanningRFID: {3}",
                      If(Me.IsOnLine = False, "NO", "Yes"),
                      If(Me.IsEnabled = True, "Yes", "No"),
                      If(Me.IsRunning = True, "Yes", "No"),
                      If(Me.ReaderIsOnLine = True, "Yes", "No"))
        End Function

        ''' <summary>
        ''' Value equality over all five fields, uptime included; And evaluates every operand and
        ''' both arguments are dereferenced, so neither may be Nothing.
        ''' </summary>
        Public Overloads Shared Function Compare(ByVal ss1 As StationStatus, ByVal ss2 As StationStatus) As Boolean
            Return (ss1.UpTime = ss2.UpTime) And
                   (ss1.IsOnLine = ss2.IsOnLine) And
                   (ss1.IsEnabled = ss2.IsEnabled) And
                   (ss1.IsRunning = ss2.IsRunning) And
                   (ss1.ReaderIsOnLine = ss2.ReaderIsOnLine)
        End Function

        Public Function CompareTo(ByVal StnStatus As StationStatus) As Boolean
            Return (StationStatus.Compare(Me, StnStatus))
        End Function

        ''' <summary>
        ''' Because this operator takes the place of reference comparison, test a StationStatus
        ''' variable for null with Is Nothing rather than = Nothing.
        ''' </summary>
        Public Shared Operator =(ss1 As StationStatus, ss2 As StationStatus) As Boolean
            Return (StationStatus.Compare(ss1, ss2))
        End Operator

        Public Shared Operator <>(ss1 As StationStatus, ss2 As StationStatus) As Boolean
            Return (Not StationStatus.Compare(ss1, ss2))
        End Operator

    End Class

    ''' <summary>
    ''' Records which of the four on/off flags differ between two statuses at the moment it is
    ''' built; uptime changes are not tracked.
    ''' </summary>
    Public Class StationStatusEvent
        ''' <summary>
        ''' Set from the local clock when the object is created, not when the status was sampled.
        ''' </summary>
        Public Timestamp As DateTime = Now

        Public StnConfig As StationConfig

        Public NewStatus As StationStatus

        Public IsOnLineChanged As Boolean
        Public IsEnabledChanged As Boolean
        Public IsRunningChanged As Boolean
        Public ReaderOnLineChanged As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal StnConfig As StationConfig)
            Me.StnConfig = StnConfig
        End Sub

        Public Sub New(ByVal StnConfig As StationConfig,
                       ByVal OldStnStatus As StationStatus,
                       ByVal NewStnStatus As StationStatus)

            Me.StnConfig = StnConfig
            ' Stored before the null substitution below, so NewStatus can still be Nothing while
            ' the change flags are computed against an all-False default.
            Me.NewStatus = NewStnStatus

            ' A missing side counts as all flags False: old Nothing with new IsOnLine True gives
            ' IsOnLineChanged True, and old IsRunning False with new Nothing gives
            ' IsRunningChanged False.
            If OldStnStatus Is Nothing Then
                OldStnStatus = New StationStatus()
            End If
            If NewStnStatus Is Nothing Then
                NewStnStatus = New StationStatus()
            End If

            ' (a = b) = False is a not-equal test, so each flag is True exactly when that field
            ' differs.
            Me.IsOnLineChanged = (OldStnStatus.IsOnLine = NewStnStatus.IsOnLine) = False
            Me.IsEnabledChanged = (OldStnStatus.IsEnabled = NewStnStatus.IsEnabled) = False
            Me.IsRunningChanged = (OldStnStatus.IsRunning = NewStnStatus.IsRunning) = False
            Me.ReaderOnLineChanged = (OldStnStatus.ReaderIsOnLine = NewStnStatus.ReaderIsOnLine) = False
        End Sub

        ''' <summary>
        ''' Returns False when only UpTime differs, since no change flag covers it.
        ''' </summary>
        Public Function AnyStateChanges() As Boolean
            Return Me.IsOnLineChanged Or
                   Me.IsEnabledChanged Or
                   Me.IsRunningChanged Or
                   Me.ReaderOnLineChanged
        End Function

    End Class

    Public Class SystemManager
        Inherits RenleTro.Threading.ThreadManager

        ''' <summary>
        ''' Created when the class is first used; the protected constructor leaves GetInstance as
        ''' the only way to reach it outside subclasses.
        ''' </summary>
        Protected Shared mSysMgr As New SystemManager
        Public Shared Function GetInstance() As SystemManager
            Return mSysMgr
        End Function
        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' mStnMgr is assigned only inside InitManager on the worker thread, so this must not be
        ''' called before that thread has started.
        ''' </summary>
        Public Sub UpdateStationList()

            mStnMgr.UpdateStationList()

        End Sub
#Region "Event Handlers of STATION MANAGER EVENTS"


        Public Event StationAdded As StationManager.StationUpdateDelegate
        Public Event StationModified As StationManager.StationUpdateDelegate
        Public Event StationRemoved As StationManager.StationUpdateDelegate
        Public Event StationConnectionStatusChanged As StationManager.StationConnectionStatusChangedDelegate
        Public Event StationStatusChanged As StationManager.StationStatusChangedDelegate

#End Region
        Public Overrides ReadOnly Property Name As String
            Get
                Return "Primewood Host Application Manager"
            End Get
        End Property
        ''' <summary>
        ''' Runs on the manager's own thread: setup, an idle wait, then teardown, in that order.
        ''' </summary>
        Protected Overloads Overrides Sub ThreadMain()

            Logger.Add("Main thread started.")
            InitManager()

            ' ExitEvent sits at index 0, so WaitAny returning 0 means exit was requested.
            Dim WaitEvents(0 To 0) As System.Threading.WaitHandle

            WaitEvents(0) = ExitEvent

            With mStnMgr
                ' Waits with no timeout, with ExitEvent in the wait set, and ends once
                ' ExitEvent is set.
                While System.Threading.WaitHandle.WaitAny(WaitEvents, System.Threading.Timeout.Infinite, False) <> 0

                End While
            End With


            ShutdownManager()
            Logger.Add("Main thread stopped.")

        End Sub

#Region "A Station Manager object to manage the list of configured Stations."
        Protected mStnMgr As StationManager
#End Region

        Protected Sub InitManager()
            Logger.Add(RenleTro.Logger.LogLevel.Warning, "Host Application System Manager initialization started...")


            ' The handlers are attached once, so a thread that starts again forwards each event once.
            If mStnMgr Is Nothing Then
                mStnMgr = StationManager.GetInstance()

                '' Reroute these events from the StationManager directly out the SystemManager so the calling program
                '' can handle the events directly with less code.
                AddHandler mStnMgr.StationAdded, AddressOf mStnMgr_StationAdded
                AddHandler mStnMgr.StationModified, AddressOf mStnMgr_StationModified
                AddHandler mStnMgr.StationRemoved, AddressOf mStnMgr_StationRemoved
                AddHandler mStnMgr.StationConnectionStatusChanged, AddressOf mStnMgr_StationConnectionStatusChanged
                AddHandler mStnMgr.StationStatusChanged, AddressOf mStnMgr_StationStatusChanged
            End If
            ' Start is called on every init, even when an earlier run already attached the
            ' handlers.
            mStnMgr.Start()

        End Sub

        Protected Sub ShutdownManager()

            Logger.Add(RenleTro.Logger.LogLevel.Warning, "Host Application System Manager shut down started...")

            ' Stops the station manager once the exit wait has ended; DO_NOT_WAIT is passed to
            ' WaitForExit as is.
            mStnMgr.Stop()
            mStnMgr.WaitForExit(DO_NOT_WAIT)

        End Sub

        ''' <summary>
        ''' Each of these handlers passes the StationInfo through unchanged, so subscribers get the
        ''' same object that StationManager raised.
        ''' </summary>
        Public Sub mStnMgr_StationAdded(ByVal StnInfo As StationInfo)
            RaiseEvent StationAdded(StnInfo)
        End Sub

        Public Sub mStnMgr_StationModified(ByVal StnInfo As StationInfo)
            RaiseEvent StationModified(StnInfo)
        End Sub

        Public Sub mStnMgr_StationRemoved(ByVal StnInfo As StationInfo)
            RaiseEvent StationRemoved(StnInfo)

        End Sub

        Public Sub mStnMgr_StationConnectionStatusChanged(ByVal StnInfo As StationInfo)
            RaiseEvent StationConnectionStatusChanged(StnInfo)

        End Sub

        Public Sub mStnMgr_StationStatusChanged(ByVal StnInfo As StationInfo)
            RaiseEvent StationStatusChanged(StnInfo)

        End Sub

    End Class


End Namespace
