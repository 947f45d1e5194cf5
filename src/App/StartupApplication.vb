' Entry point and application-framework host for the Windows Forms program. Main first runs
' RuntimeInitializer.Initialize, then builds the single StartupApplication, whose constructor sets
' framework options from configured values, and Run drives the framework through OnInitialize, the
' splash screen, OnStartup and OnCreateMainForm. The shared mApp holds that instance for Instance
' and ActivateMainForm.
Imports System.Runtime.CompilerServices
Imports Microsoft.VisualBasic.ApplicationServices

Namespace App

    Friend NotInheritable Class StartupApplication

        Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        ''' <summary>
        ''' Set only in Main; ActivateMainForm throws if it is called before Main has assigned it.
        ''' </summary>
        Private Shared mApp As StartupApplication

        Public Sub New()

            MyBase.New(CType(EmbeddedResourceReader.ReadInt32(48), AuthenticationMode))

            Me.IsSingleInstance = EmbeddedResourceReader.ReadInt32(52) <> 0
            Me.EnableVisualStyles = EmbeddedResourceReader.ReadInt32(56) <> 0
            Me.SaveMySettingsOnExit = EmbeddedResourceReader.ReadInt32(60) <> 0
            Me.ShutdownStyle = CType(EmbeddedResourceReader.ReadInt32(64), ShutdownMode)

        End Sub

        ''' <summary>
        ''' STAThread is required for Windows Forms; NoInlining keeps Main as its own frame.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
        <STAThread()>
        Public Shared Sub Main(ByVal commandLineArgs As String())

            ' Runs before the application object or any form exists.
            RuntimeInitializer.Initialize()

            mApp = New StartupApplication()

            mApp.Run(commandLineArgs)

        End Sub

        Public Shared ReadOnly Property Instance As StartupApplication
            Get
                Return mApp
            End Get
        End Property

        ''' <summary>
        ''' When called off the UI thread, it invokes itself on that thread, where InvokeRequired is
        ''' false and the form is activated.
        ''' </summary>
        Public Shared Sub ActivateMainForm()

            If mApp.MainForm IsNot Nothing Then

                If mApp.MainForm.InvokeRequired Then

                    mApp.MainForm.Invoke(New MethodInvoker(AddressOf ActivateMainForm))

                Else

                    mApp.MainForm.Activate()

                End If

            End If

        End Sub

        Public Shared Function IsCompatibleHost() As Boolean
            ' IntPtr.Size is 4 in a 32-bit process and 8 in a 64-bit one, so this checks the
            ' process bitness against a configured value.
            Return IntPtr.Size = EmbeddedResourceReader.ReadInt32(24)
        End Function

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = New CabineTRACK_Host_App.frmMain()
        End Sub

        Protected Overrides Sub OnCreateSplashScreen()

            ' The splash screen and its minimum display time apply only when no debugger is
            ' attached.
            If Not Debugger.IsAttached Then

                Me.MinimumSplashScreenDisplayTime = EmbeddedResourceReader.ReadInt32(28)

                Me.SplashScreen = New FormSplash()

            End If

        End Sub

        Protected Overrides Function OnInitialize(ByVal commandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean

            Threading.Thread.CurrentThread.Name = EmbeddedStringReader.ReadString(182)

            Dim cp As Process = Process.GetCurrentProcess()

            ' The affinity value is a processor bitmask; for example 1 restricts the process to
            ' the first processor.
            cp.ProcessorAffinity = New IntPtr(EmbeddedResourceReader.ReadInt32(32))

            Return MyBase.OnInitialize(commandLineArgs)

        End Function

        Protected Overrides Function OnStartup(ByVal eventArgs As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) As Boolean

            ' Copies settings from an earlier install once, then stores a flag so later starts
            ' skip the upgrade.
            If Not My.Settings.SettingsUpgraded Then

                My.Settings.Upgrade()

                My.Settings.SettingsUpgraded = EmbeddedResourceReader.ReadInt32(36) <> 0

                My.Settings.Save()

            End If

            Return MyBase.OnStartup(eventArgs)

        End Function

        Protected Overrides Function OnUnhandledException(ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) As Boolean

            ' The configured message prefix is joined to the exception text before the base
            ' handler decides the outcome.
            MessageBox.Show(EmbeddedStringReader.ReadString(199) & e.Exception.Message,
                            EmbeddedStringReader.ReadString(278),
                            CType(EmbeddedResourceReader.ReadInt32(40), MessageBoxButtons),
                            CType(EmbeddedResourceReader.ReadInt32(44), MessageBoxIcon))

            Return MyBase.OnUnhandledException(e)

        End Function

    End Class

End Namespace
