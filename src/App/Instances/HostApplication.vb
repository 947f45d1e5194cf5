' Starts and hosts the Windows Forms program as a single-instance application. Main creates the
' one shared instance and runs it, and the framework then calls the overrides in order:
' OnInitialize, OnStartup, and finally OnCreateMainForm. OnStartup copies user settings into the
' shared application configuration and derives four database connection descriptions from one
' connection string, then saves that configuration. The static instance field set by Main is what
' Current and ActivateMainForm read, so both rely on Main having run first.
Imports System.Data.SqlClient
Imports RenleTro.NAAP.CabineTRACK


Namespace App.Instances
Friend NotInheritable Class HostApplication
    Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

    ''' <summary>
    ''' Assigned only in Main, so Current returns Nothing until Main has run.
    ''' </summary>
    Private Shared _instance As HostApplication

    ''' <summary>
    ''' Windows authentication ties the current user to the Windows account. Single-instance mode
    ''' makes a second launch pass its command line to the running instance instead of starting
    ''' another process. The application ends when the main form closes, even if other forms are
    ''' still open.
    ''' </summary>
    Sub New()
        MyBase.New(Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
        Me.IsSingleInstance = True
        Me.EnableVisualStyles = True
        Me.SaveMySettingsOnExit = True
        Me.ShutdownStyle = Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
    End Sub

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment on the UI thread.
    ''' </summary>
    <STAThread()>
    Public Shared Sub Main(commandLineArguments As String())
        _instance = New HostApplication
        _instance.Run(commandLineArguments)
    End Sub

    Public Shared ReadOnly Property Current() As HostApplication
        Get
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' May be called from any thread. Off the UI thread, it re-calls itself through Invoke on the
    ''' form's thread and returns, so Activate runs exactly once, on the right thread. It does
    ''' nothing while no main form exists.
    ''' </summary>
    Public Shared Sub ActivateMainForm()
        If (_instance.MainForm IsNot Nothing) Then
            If (_instance.MainForm.InvokeRequired) Then
                _instance.MainForm.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf ActivateMainForm))
                Return
            End If

            _instance.MainForm.Activate()
        End If
    End Sub

    ''' <summary>
    ''' Only the LoggedIn status counts as authenticated; every other status returns False.
    ''' </summary>
    Public Shared Function IsAuthenticated() As Boolean
        Return AppSecurity.GetLoginStatus() = LoginStatus.LoggedIn
    End Function

    Protected Overrides Sub OnCreateMainForm()
        ' Create the main form.
        Me.MainForm = New RenleTroForm
    End Sub

    ''' <summary>
    ''' The splash screen is shown only when WebMode is False. The 2000 ms minimum keeps it visible
    ''' for at least two seconds, even if startup finishes sooner.
    ''' </summary>
    Protected Overrides Sub OnCreateSplashScreen()
        If (Not WebMode) Then
            ' Create the splash screen.
            Me.MinimumSplashScreenDisplayTime = 2000
            Me.SplashScreen = New RenleTroSplash
        End If
    End Sub

    ''' <summary>
    ''' Both registrations run before the base initialization, so they are in place before any form
    ''' appears.
    ''' </summary>
    Protected Overrides Function OnInitialize(commandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean
        ' Register any necessary watermark resource.
        AssemblyInfo.RegisterWatermark(Reflection.Assembly.GetExecutingAssembly(), "")
        ' Register the main icon as external UI resource.
        IconManager.RegisterExternalIcon(My.Resources.MainIcon, New IntPtr(AppResources.UnmanagedIcon.North))

        Return MyBase.OnInitialize(commandLineArgs)
    End Function


    Protected Overrides Function OnStartup(eventArgs As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) As Boolean
        ' Once the configuration exists, fill it from the user settings and configure the database connections.
        If (Not IsNothing(CabineTRACK_Host_App.App.Configuration)) Then
            ' Carry the settings of a previous version forward, once.
            If (Not My.Settings.SettingsUpgraded) Then
                My.Settings.Upgrade()
                My.Settings.SettingsUpgraded = True
                My.Settings.Save()
            End If

            ' The whole block is skipped when the configuration is Nothing, and startup then
            ' continues without these values. Each call copies one user setting into the matching
            ' configuration entry.
            AppConfig.SetIsEventLogEnabled(CabineTRACK_Host_App.App.Configuration, My.Settings.IsEventLogEnabled)
            AppBoolean.SetConnectOnStartup(CabineTRACK_Host_App.App.Configuration, My.Settings.ConnectOnStartup)
            AppNumeric.SetServerConnectionInterval(CabineTRACK_Host_App.App.Configuration, My.Settings.ServerConnectionInterval)
            AppNumeric.SetCutListDequeueCheckInterval(CabineTRACK_Host_App.App.Configuration, My.Settings.CutListDequeueCheckInterval)
            AppNumeric.SetPalletListDequeueCheckInterval(CabineTRACK_Host_App.App.Configuration, My.Settings.PalletListDequeueCheckInterval)
            AppString.SetDatabaseServerName(CabineTRACK_Host_App.App.Configuration, My.Settings.DatabaseServerName)
            AppString.SetDatabaseInstanceName(CabineTRACK_Host_App.App.Configuration, My.Settings.DatabaseInstanceName)
            AppString.SetDatabaseDataTableName(CabineTRACK_Host_App.App.Configuration, My.Settings.DatabaseDataTableName)
            AppString.SetDatabaseUserLogTableName(CabineTRACK_Host_App.App.Configuration, My.Settings.DatabaseUserLogTableName)
            AppString.SetDatabaseProductionTableName(CabineTRACK_Host_App.App.Configuration, My.Settings.DatabaseProductionTableName)
            AppString.SetDatabaseWashingTableName(CabineTRACK_Host_App.App.Configuration, My.Settings.DatabaseWashingTableName)
            AppString.SetDatabaseUserName(CabineTRACK_Host_App.App.Configuration, My.Settings.DatabaseUserName)
            AppString.SetDatabaseUserPassword(CabineTRACK_Host_App.App.Configuration, My.Settings.DatabaseUserPassword)
            AppString.SetDatabaseMainName(CabineTRACK_Host_App.App.Configuration, My.Settings.DatabaseMainName)

            ' Main database.
            Dim sqlConnection As New SqlConnectionStringBuilder(My.Settings.ConnectionString)
            ' The builder parses the connection string once. Each later database replaces only
            ' InitialCatalog, so all four share the server, user ID and password. For example, a
            ' string naming server S and catalog Main yields a logging entry with server S and the
            ' catalog from DatabaseLoggingName.
            AppString.SetServerName(CabineTRACK_Host_App.App.Configuration, sqlConnection.DataSource)
            AppString.SetDatabaseName(CabineTRACK_Host_App.App.Configuration, sqlConnection.InitialCatalog)
            AppString.SetUserName(CabineTRACK_Host_App.App.Configuration, sqlConnection.UserID)
            AppString.SetPassword(CabineTRACK_Host_App.App.Configuration, sqlConnection.Password)
            ' ConnectionString is rebuilt from the builder's current state. It must therefore be
            ' read after InitialCatalog is set for each database, or the previous catalog would be
            ' stored.
            AppString.SetConnectionString(CabineTRACK_Host_App.App.Configuration, sqlConnection.ConnectionString)

            ' Logging database.
            sqlConnection.InitialCatalog = My.Settings.DatabaseLoggingName
            AppString.SetLoggingServerName(CabineTRACK_Host_App.App.Configuration, sqlConnection.DataSource)
            AppString.SetLoggingDatabaseName(CabineTRACK_Host_App.App.Configuration, sqlConnection.InitialCatalog)
            AppString.SetLoggingUserName(CabineTRACK_Host_App.App.Configuration, sqlConnection.UserID)
            AppString.SetLoggingPassword(CabineTRACK_Host_App.App.Configuration, sqlConnection.Password)
            AppString.SetLoggingConnectionString(CabineTRACK_Host_App.App.Configuration, sqlConnection.ConnectionString)

            ' Finishing database.
            sqlConnection.InitialCatalog = My.Settings.DatabaseFinishingName
            AppString.SetFinishingServerName(CabineTRACK_Host_App.App.Configuration, sqlConnection.DataSource)
            AppString.SetFinishingDatabaseName(CabineTRACK_Host_App.App.Configuration, sqlConnection.InitialCatalog)
            AppString.SetFinishingUserName(CabineTRACK_Host_App.App.Configuration, sqlConnection.UserID)
            AppString.SetFinishingPassword(CabineTRACK_Host_App.App.Configuration, sqlConnection.Password)
            AppString.SetFinishingConnectionString(CabineTRACK_Host_App.App.Configuration, sqlConnection.ConnectionString)

            ' Lordezo database.
            sqlConnection.InitialCatalog = My.Settings.DatabaseLordezoName
            AppString.SetLordezoServerName(CabineTRACK_Host_App.App.Configuration, sqlConnection.DataSource)
            AppString.SetLordezoDatabaseName(CabineTRACK_Host_App.App.Configuration, sqlConnection.InitialCatalog)
            AppString.SetLordezoUserName(CabineTRACK_Host_App.App.Configuration, sqlConnection.UserID)
            AppString.SetLordezoPassword(CabineTRACK_Host_App.App.Configuration, sqlConnection.Password)
            AppString.SetLordezoConnectionString(CabineTRACK_Host_App.App.Configuration, sqlConnection.ConnectionString)

            ' This flag is set to True unconditionally, not taken from the user settings.
            AppBoolean.SetConnectWithPermissions(CabineTRACK_Host_App.App.Configuration, True)
            ' The configuration is saved once, after every value above has been set, so the stored
            ' copy holds the complete set.
            Dim saved As Boolean = AppConfig.Save(CabineTRACK_Host_App.App.Configuration)
        End If

        ' Returning the base result lets the framework continue to main form creation, unless the
        ' Startup event cancels it.
        Return MyBase.OnStartup(eventArgs)
    End Function

    ''' <summary>
    ''' The message text is built from the startup error resource followed by whatever
    ''' ErrorLog.LogError returns for the exception, so logging happens before the dialog appears.
    ''' Exit behavior is then left to the base implementation.
    ''' </summary>
    Protected Overrides Function OnUnhandledException(e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) As Boolean
        Dim answer As DialogResult = MessageBox.Show(String.Concat(My.Resources.StartupApplicationErrorKey, ErrorLog.LogError(e.Exception)), My.Resources.StartupCabineTRACKKey, MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        Return MyBase.OnUnhandledException(e)
    End Function
End Class
End Namespace
