' Glue between the main window, its saved settings and the background services that report station
' changes. On first load the window restores its saved state and tray behaviour, then
' InitializeServices connects the database, adds a database event logger and starts the station
' watcher and the data snapshot manager. Station events come in on other threads; each handler
' re-enters itself on the UI thread through Invoke before it touches the list. On close, the
' settings are saved, stopThreads detaches the station handlers and stops the snapshot manager,
' and only then does ShutdownServices stop the watcher and dispose the database.
Imports RenleTro
Imports RenleTro.Logger
Imports RenleTro.CabineTRACK
Imports RenleTro.CabineTRACK.Lordezo
Imports RenleTro.Io
Imports RenleTro.NorthernIdent
Imports RenleTro.Threading

Namespace CabineTRACK_Host_App
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Decides whether the window may close: the close reason picks which prompt setting applies,
    ''' and without a prompt the Prompt_Close_To_SysTray setting alone decides. For example, with no
    ''' exit prompt and close-to-tray on, closing is False, so the close is cancelled.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As System.Windows.Forms.FormClosingEventArgs)
        ' The base call runs the FormClosing handlers first, and e.Cancel is assigned
        ' unconditionally at the end, so any Cancel value a handler set is replaced by this
        ' method's decision.
        MyBase.OnFormClosing(e)
        Dim prompt As Boolean = My.Settings.Prompt_Exit
        Select Case e.CloseReason
            Case CloseReason.FormOwnerClosing, CloseReason.MdiFormClosing, CloseReason.None, CloseReason.UserClosing, CloseReason.ApplicationExitCall
                prompt = My.Settings.Prompt_Exit
            Case CloseReason.TaskManagerClosing, CloseReason.WindowsShutDown
                ' Task Manager and Windows shutdown closes use their own prompt setting, so these
                ' can be allowed to exit without asking even when a user close asks.
                prompt = My.Settings.Prompt_WinExit
        End Select
        Dim closing As Boolean = Not My.Settings.Prompt_Close_To_SysTray
        If prompt Then
            Dim answer As DialogResult
            answer = MessageBox.Show(My.Application.Info.ProductName & " is still running. Do you want to exit?", "Are you sure?",
                                     MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            ' A Yes answer allows the close even when close-to-tray is on, and a No answer cancels
            ' it.
            closing = (answer = DialogResult.Yes)
        End If

        e.Cancel = Not closing
    End Sub

    ''' <summary>
    ''' Restores the window and its check boxes as they were saved, puts the tray manager on the
    ''' window and starts the services.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' Mono raises Load again each time the window is made again (the tray manager's hide and
        ' show do that): the window and services are set up once.
        If _minToSysTrayManager IsNot Nothing Then Return
        ' The saved window state is restored before the tray manager is attached to the window.
        RestoreWindowState()
        KeepWindowOnTop = My.Settings.KeepWindowOnTop
        _minToSysTrayManager = New MinToSysTrayMgr(Me, My.Settings.MinimizeToSysTray)
        _minToSysTrayManager.MinimizeOnClose = My.Settings.Prompt_Close_To_SysTray
        _minToSysTrayManager.Enabled = My.Settings.MinimizeToSysTray
        ' The field starts False, so a saved True passes the property's guard: it enables the
        ' manager and ticks the check box, whose change handler calls the setter again and stops
        ' at the guard.
        MinimizeToSysTray = My.Settings.MinimizeToSysTray
        InitializeServices()
    End Sub

    ''' <summary>
    ''' Runs only after the close was not cancelled; the two window options are copied into
    ''' My.Settings before SaveWindowState, and the handlers are detached before ShutdownServices
    ''' stops the station watcher.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        My.Settings.KeepWindowOnTop = KeepWindowOnTop
        My.Settings.MinimizeToSysTray = MinimizeToSysTray
        SaveWindowState()
        stopThreads()
        ShutdownServices()
    End Sub

    ''' <summary>
    ''' Reads the window's TopMost directly. The setter changes TopMost and the check box only when
    ''' the value differs, so the check box's change handler calling back in with the same value
    ''' does nothing.
    ''' </summary>
    Protected Property KeepWindowOnTop As Boolean
        Get
            Return Me.TopMost
        End Get
        Set(ByVal value As Boolean)
            If value <> Me.TopMost Then
                Me.TopMost = value
                chkKeepWindowOnTop.Checked = Me.TopMost
            End If
        End Set
    End Property

    ''' <summary>
    ''' Backed by its own field rather than the tray manager, so it can be set before the manager
    ''' exists; the manager's Enabled is updated only once OnLoad has created it.
    ''' </summary>
    Protected Property MinimizeToSysTray As Boolean
        Get
            Return _minimizeToTrayEnabled
        End Get
        Set(ByVal value As Boolean)
            ' The same guard as KeepWindowOnTop, against the chkMinimizeToSysTray change handler
            ' calling back in.
            If value <> _minimizeToTrayEnabled Then
                _minimizeToTrayEnabled = value
                If _minToSysTrayManager IsNot Nothing Then
                    _minToSysTrayManager.Enabled = _minimizeToTrayEnabled
                End If
                chkMinimizeToSysTray.Checked = MinimizeToSysTray
            End If
        End Set
    End Property

    Private Sub HandleRefreshClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LoadOutput()
    End Sub

    Private Sub HandleEditStationsClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frm As frmEditStations
        frm = New frmEditStations
        Try
            ' ShowDialog blocks until the editor closes, and its two flags are checked separately:
            ' a new view order only reloads this window's list, and a configuration change makes
            ' the station service reload its list.
            frm.ShowDialog()
            If frm.StnViewOrderChanged Then
                ReloadStationList()
            End If
            If frm.StnConfigChanged Then
                ' The watcher may be Nothing when the database was unreachable at setup, so the
                ' call is skipped then.
                _stationWatcher?.UpdateStationList()
            End If
        Finally
            If frm IsNot Nothing Then
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' here even if a reload throws.
                frm.Dispose()
            End If
        End Try
    End Sub

    Private Sub HandleOptionsClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frm As frmOptions
        frm = New frmOptions
        Try
            frm.ShowDialog()
            ' Setup runs again only when the connection now fails the test, which reconnects with
            ' whatever connection strings the dialog left in My.Settings.
            If Not _database.TestConnection Then
                InitializeServices()
            End If
        Finally
            If frm IsNot Nothing Then
                frm.Dispose()
            End If
        End Try
    End Sub

    Private Sub HandleHelpClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ShowHelp()
    End Sub

    Private Sub HandleKeepOnTopChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        KeepWindowOnTop = chkKeepWindowOnTop.Checked
    End Sub

    Private Sub HandleMinimizeToTrayChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MinimizeToSysTray = chkMinimizeToSysTray.Checked
    End Sub
    ''' <summary>
    ''' When a station is added, add it to the list
    ''' </summary>
    Private Sub OnStationAdded(station As StationInfo)
        Try
            ' Station events are raised off the UI thread. Invoke runs this same method on the UI
            ' thread and waits for it, where InvokeRequired is False and the row is added; an
            ' exception on either path is logged, not rethrown.
            If InvokeRequired Then
                Dim d As New StationManager.StationUpdateDelegate(AddressOf OnStationAdded)
                Invoke(d, New Object() {station})
            Else
                AddStationRow(station)
            End If
        Catch ex As Exception
            log(LogLevel.Error, "+ Error While Updating Station List.", ex)
        End Try
    End Sub

    Private Sub OnStationChanged(station As StationInfo)
        Try
            If InvokeRequired Then
                Dim d As New StationManager.StationUpdateDelegate(AddressOf OnStationChanged)
                Invoke(d, New Object() {station})
            Else
                UpdateStationRow(station)
            End If
        Catch ex As Exception
            log(LogLevel.Error, "+ Error While Updating Station List.", ex)
        End Try
    End Sub

    Private Sub OnStationRemoved(station As StationInfo)
        Try
            If InvokeRequired Then
                Dim d As New StationManager.StationUpdateDelegate(AddressOf OnStationRemoved)
                Invoke(d, New Object() {station})
            Else
                RemoveStation(station)
            End If
        Catch ex As Exception
            log(LogLevel.Error, "+ Error While Updating Station List.", ex)
        End Try
    End Sub
    ''' <summary>
    ''' When the system is connected to a station
    ''' </summary>
    Private Sub OnStationConnectionChanged(station As StationInfo)
        Try
            If InvokeRequired Then
                Dim d As New StationManager.StationConnectionStatusChangedDelegate(AddressOf OnStationConnectionChanged)
                Invoke(d, New Object() {station})
            Else
                RefreshStation(station)
            End If
        Catch ex As Exception
            log(LogLevel.Error, "+ Error While Updating Station List.", ex)
        End Try
    End Sub
    ''' <summary>
    ''' When the system is running, standing by, etc.
    ''' </summary>
    Private Sub OnStationStatusChanged(station As StationInfo)
        Try
            If InvokeRequired Then
                Dim d As New StationManager.StationStatusChangedDelegate(AddressOf OnStationStatusChanged)
                Invoke(d, New Object() {station})
            Else
                UpdateStationStatus(station)
            End If
        Catch ex As Exception
            log(LogLevel.Error, "+ Error While Updating Station List.", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Sets up the SystemManager and links in the StationManager.
    ''' </summary>
    Private Sub InitializeServices()
        log()
        log(LogLevel.Info, "Setting Up System Resources...", My.Application.Info.ProductName, My.Application.Info.Version, IIf(App.StartupApplication.IsCompatibleHost(), "", ""))
        ' Lets the window process pending messages before Connect, which may block for a while.
        Application.DoEvents()

        _database = DBManager.GetInstance()
        _database.Connect(My.Settings.CabineTRACKSqlConnectionString)
        RFIDExportDBManager.GetInstance().ConnectionString = My.Settings.RFIDExportSqlConnectionString
        _database.RegisterHost(My.Computer.Name, 0)
        ' Added once: a re-run after the options dialog would write each entry again.
        If _eventLogger Is Nothing Then
            _eventLogger = New DBEventLogger(LogLevel.Error, New TextLogListener(LogLevel.Info))
            Logger.AddListener(_eventLogger)
        End If
        ' The status label shows whether the new connection passes a test at this point.
        UpdateStatusLabel(StatusLabel, "", _database.TestConnection)

        ' Without a working connection no watcher is created, and the station list receives no
        ' events. A watcher set up by an earlier run keeps its handlers and goes on running.
        If _stationWatcher Is Nothing AndAlso _database.TestConnection Then
            _stationWatcher = SystemManager.GetInstance()
            AddHandler _stationWatcher.StationAdded, New StationManager.StationUpdateDelegate(AddressOf OnStationAdded)
            AddHandler _stationWatcher.StationModified, New StationManager.StationUpdateDelegate(AddressOf OnStationChanged)
            AddHandler _stationWatcher.StationRemoved, New StationManager.StationUpdateDelegate(AddressOf OnStationRemoved)
            AddHandler _stationWatcher.StationConnectionStatusChanged, New StationManager.StationConnectionStatusChangedDelegate(AddressOf OnStationConnectionChanged)
            AddHandler _stationWatcher.StationStatusChanged, New StationManager.StationStatusChangedDelegate(AddressOf OnStationStatusChanged)

            _stationWatcher.Start()
        End If

        ' Created and started only once; when setup runs again, the existing snapshot manager is
        ' kept with the connection strings and tables it was given.
        If _snapshotManager Is Nothing Then
            _snapshotManager = New DataSnapshotManager(My.Settings.SnapshotSrcSqlConnectionString, My.Settings.SnapshotDstSqlConnectionString,
                                                       My.Settings.SnapshotTableNames.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(t) t.Trim()).ToList())
            _snapshotManager.Start()
        End If
    End Sub
    ''' <summary>
    ''' Stops the data snapshot thread and detaches the station list: the station service's
    ''' shutdown raises StationRemoved, whose Invoke would wait on this thread until StopAll's
    ''' timeout.
    ''' </summary>
    Private Sub stopThreads()
        If _stationWatcher IsNot Nothing Then
            ' RemoveHandler with AddressOf matches the delegates added in InitializeServices
            ' because they name the same method on the same form.
            RemoveHandler _stationWatcher.StationAdded, AddressOf OnStationAdded
            RemoveHandler _stationWatcher.StationModified, AddressOf OnStationChanged
            RemoveHandler _stationWatcher.StationRemoved, AddressOf OnStationRemoved
            RemoveHandler _stationWatcher.StationConnectionStatusChanged, AddressOf OnStationConnectionChanged
            RemoveHandler _stationWatcher.StationStatusChanged, AddressOf OnStationStatusChanged
        End If
        If _snapshotManager IsNot Nothing Then
            _snapshotManager.Stop()
            ' Waits at most 5000 for the snapshot thread, then drops the reference whether or not
            ' it has exited.
            _snapshotManager.WaitForExit(5000)
            _snapshotManager = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Shows how the window and its menus are used.
    ''' </summary>
    Private Sub ShowHelp()
        MessageBox.Show(String.Join(Environment.NewLine, {
            My.Application.Info.ProductName & " " & My.Application.Info.Version.ToString(),
            "",
            "The list shows each configured station: its name, description and IP address, whether it is enabled, " &
            "available and running, and whether its reader is on line. Stations connect to this host by themselves.",
            "",
            "Tools > Edit Stations: add, edit, delete and order the stations.",
            "Tools > Options: the database connection strings.",
            "E-mail notification: its settings are in the configuration file (Configuration.json).",
            "Tools > Refresh: checks the database connection and reloads the station list.",
            "Keep window on top / Minimize to system tray: window behaviour, kept between runs.",
            "",
            "The status bar turns red while the database cannot be reached."}),
            My.Application.Info.ProductName & " Help", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Shows the database state again and has the station service reload its list.
    ''' </summary>
    Private Sub LoadOutput()
        ' The Nothing check covers a call before InitializeServices has set the database field.
        UpdateStatusLabel(StatusLabel, "", _database IsNot Nothing AndAlso _database.TestConnection)
        ' The station service reloads its list before this window reloads its own.
        If _stationWatcher IsNot Nothing Then _stationWatcher.UpdateStationList()
        ReloadStationList()
    End Sub

    ''' <summary>
    ''' Closes all System Resources
    ''' </summary>
    Private Sub ShutdownServices()
        ' The station watcher is passed to StopAll with a 5000 limit, and the database is disposed
        ' only after StopAll returns.
        ThreadManager.StopAll(5000, _stationWatcher)

        log(LogLevel.Info, "Closing System Resources...", My.Application.Info.ProductName)

        If _database IsNot Nothing Then
            _database.Dispose()
        End If

        log()
    End Sub

    Private Sub AddStationRow(station As StationInfo)
        Dim item As ListViewItem
        ' The upper bound is Count - 1, so the array has one empty string per column and the new
        ' item gets a sub-item for every column ApplyStation may fill.
        Dim columns(StationList.Columns.Count - 1) As String
        item = New ListViewItem(columns)
        ' Turned off so each sub-item can keep its own colours and font instead of the item's.
        item.UseItemStyleForSubItems = False
        ApplyStation(item, station)
        ' Layout is held off while the row is added and the list is reloaded, and resumed once
        ' after both.
        Me.SuspendLayout()
        StationList.Items.Add(item)
        ReloadStationList()
        Me.ResumeLayout()
    End Sub

    Private Sub UpdateStationRow(station As StationInfo)
        ' Rows are found by station name; a change for a station with no row yet adds one, so a
        ' missed StationAdded event still ends with the station listed.
        Dim item As ListViewItem = FindItemByName(station.Name)
        If item IsNot Nothing Then
            ApplyStation(item, station)
        Else
            AddStationRow(station)
        End If
    End Sub

End Class
End Namespace
