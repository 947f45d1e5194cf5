Namespace App

    ''' <summary>
    ''' Setup that has to be in place before the first form or control is created.
    ''' </summary>
    Friend NotInheritable Class RuntimeInitializer

        Public Shared Sub Initialize()
            ' Must be set before any window exists: exceptions on the UI thread then reach the
            ' application's unhandled-exception handler.
            Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)

            ' Loads the configuration file (or its defaults) before any service reads it.
            Dim config As CabineTRACK_Host_App.AppConfig = Configuration
        End Sub

    End Class

    ''' <summary>The program's configuration, loaded once through AppConfig's own provider.</summary>
    Friend Module ConfigurationStore

        Private ReadOnly mLock As New Object
        Private mConfiguration As CabineTRACK_Host_App.AppConfig

        Public ReadOnly Property Configuration As CabineTRACK_Host_App.AppConfig
            Get
                SyncLock mLock
                    If mConfiguration Is Nothing Then
                        Dim config As New CabineTRACK_Host_App.AppConfig()
                        config.Initialize(sectionName:=CabineTRACK_Host_App.AppConfig.HostSectionName)
                        mConfiguration = config
                    End If
                    Return mConfiguration
                End SyncLock
            End Get
        End Property

    End Module

End Namespace
