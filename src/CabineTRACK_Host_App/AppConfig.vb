' Holds the host application's persisted settings as a Westwind AppConfiguration subclass. It
' covers window placement and tray and on-top behavior, e-mail notification fields, the listen
' port, and two backup-log stop times. It also holds four sets of SQL connection fields: snapshot
' source, snapshot destination, export and the CabineTRACK database. The constructor fills every
' property from the d_ constants through SetDefaults, so a new instance has defined values before
' anything is read from storage. When the base class needs a provider, OnCreateDefaultProvider
' points it at Configuration.json in the per-user local application data folder and marks the four
' password properties for encryption.
Option Strict On
Option Explicit On
Option Infer Off

Imports Westwind.Utilities.Configuration

Namespace CabineTRACK_Host_App

''' <summary>
''' Each public read/write property is one setting. Adding a setting means adding a backing field, a
''' d_ default and a line in SetDefaults; without that line a new instance starts with the type's
''' default value, which is Nothing for strings.
''' </summary>
Public Class AppConfig
    Inherits Westwind.Utilities.Configuration.AppConfiguration

    ''' <summary>
    ''' Section name available to other code in the assembly. OnCreateDefaultProvider works only
    ''' with the sectionName it is handed and does not read this constant.
    ''' </summary>
    Friend Const HostSectionName As String = "Dalvevo.CabineTrack.Host"
    ''' <summary>
    ''' Stays Nothing until OnCreateDefaultProvider runs. It then holds the full path of
    ''' Configuration.json under Application.LocalUserAppDataPath, so other code in the assembly can
    ''' locate the settings file.
    ''' </summary>
    Friend JsonConfigFilePath As String

#Region "Default Values"
    ''' <summary>
    ''' Private defaults read only by SetDefaults, so changing one of these changes what a freshly
    ''' constructed instance starts with.
    ''' </summary>
    Private Const d_SettingsUpgraded As Boolean = False
    Private Const d_MinimizeToSysTray As Boolean = False
    Private Const d_Email_Enabled As Boolean = False
    Private Const d_Email_SMTPServerName As String = ""
    Private Const d_Email_FromAddress As String = ""
    Private Const d_Email_ToAddress As String = ""
    Private Const d_Email_Subject As String = "CabineTRACK Notification"
    Private Const d_ListenPort As Integer = 14220
    Private Const d_KeepWindowOnTop As Boolean = False
    Private Const d_StationViewOrder As String = ""
    ''' <summary>
    ''' A single comma-separated string naming five tables. Nothing here splits it, so whatever
    ''' consumes SnapshotTableNames must separate the names on commas itself.
    ''' </summary>
    Private Const d_SnapshotTableNames As String = "MasterTable,MasterTableXRef,PaintedItemStructure,RFIDItemBase,RFIDReadLocation"
    ''' <summary>
    ''' The snapshot source and export defaults use SQL authentication, with integrated security
    ''' False and a user name. The snapshot destination and CabineTRACK defaults use integrated
    ''' security with empty user names.
    ''' </summary>
    Private Const d_SnapshotSrcSqlDataSource As String = "dbserver1.example"
    Private Const d_SnapshotSrcSqlInitialCatalog As String = "CabineTRACKWork"
    Private Const d_SnapshotSrcSqlIntegratedSecurity As Boolean = False
    Private Const d_SnapshotSrcSqlUser As String = "sqluser"
    Private Const d_SnapshotSrcSqlPassword As String = ""
    Private Const d_SnapshotDstSqlDataSource As String = ".\SQLExpress"
    Private Const d_SnapshotDstSqlInitialCatalog As String = "CALVENEXSnapshot"
    Private Const d_SnapshotDstSqlIntegratedSecurity As Boolean = True
    Private Const d_SnapshotDstSqlUser As String = ""
    Private Const d_SnapshotDstSqlPassword As String = ""
    Private Const d_ExportSqlDataSource As String = "dbserver1.example"
    Private Const d_ExportSqlInitialCatalog As String = "CabineTRACKWork"
    Private Const d_ExportSqlIntegratedSecurity As Boolean = False
    Private Const d_ExportSqlUser As String = "sqluser"
    Private Const d_ExportSqlPassword As String = ""
    Private Const d_CabineTrackSqlDataSource As String = ".\SQLExpress"
    Private Const d_CabineTrackSqlInitialCatalog As String = "CabineTRACK"
    Private Const d_CabineTrackSqlIntegratedSecurity As Boolean = True
    Private Const d_CabineTrackSqlUser As String = ""
    Private Const d_CabineTrackSqlPassword As String = ""
    ''' <summary>
    ''' DateTime and Rectangle values are not constant expressions in Visual Basic, so these
    ''' defaults are Shared ReadOnly fields instead of Const. Both stop-time defaults use the same
    ''' date.
    ''' </summary>
    Private Shared ReadOnly d_TagActivityBackupLogStopTime As New DateTime(2000, 1, 1)
    Private Shared ReadOnly d_RFIDExportBackupLogStopTime As New DateTime(2000, 1, 1)
    ''' <summary>
    ''' Rectangle is a value type, so assigning d_Bounds in SetDefaults copies it. Later changes to
    ''' Bounds never alter this shared default.
    ''' </summary>
    Private Shared ReadOnly d_Bounds As New Rectangle(0, 0, 0, 0)
    Private Shared ReadOnly d_WindowState As FormWindowState = FormWindowState.Normal
#End Region

    ''' <summary>
    ''' Calling SetDefaults here guarantees every property, including every string, holds a defined
    ''' value as soon as the object exists, before the base class reads any stored values.
    ''' </summary>
    Public Sub New()
        SetDefaults()
    End Sub

#Region "Public Properties"
    ''' <summary>
    ''' Every property below passes straight through to its backing field with no validation or
    ''' change notification. Any value is stored as given, including Nothing for strings, an
    ''' out-of-range port or a negative-sized rectangle.
    ''' </summary>
    Private _SettingsUpgraded As Boolean
    Public Property SettingsUpgraded() As Boolean
        Get
            Return _SettingsUpgraded
        End Get
        Set(ByVal value As Boolean)
            _SettingsUpgraded = value
        End Set
    End Property

    Private _MinimizeToSysTray As Boolean
    Public Property MinimizeToSysTray() As Boolean
        Get
            Return _MinimizeToSysTray
        End Get
        Set(ByVal value As Boolean)
            _MinimizeToSysTray = value
        End Set
    End Property

    Private _Email_Enabled As Boolean
    Public Property Email_Enabled() As Boolean
        Get
            Return _Email_Enabled
        End Get
        Set(ByVal value As Boolean)
            _Email_Enabled = value
        End Set
    End Property

    Private _Email_SMTPServerName As String
    Public Property Email_SMTPServerName() As String
        Get
            Return _Email_SMTPServerName
        End Get
        Set(ByVal value As String)
            _Email_SMTPServerName = value
        End Set
    End Property

    Private _Email_FromAddress As String
    Public Property Email_FromAddress() As String
        Get
            Return _Email_FromAddress
        End Get
        Set(ByVal value As String)
            _Email_FromAddress = value
        End Set
    End Property

    Private _Email_ToAddress As String
    Public Property Email_ToAddress() As String
        Get
            Return _Email_ToAddress
        End Get
        Set(ByVal value As String)
            _Email_ToAddress = value
        End Set
    End Property

    Private _Email_Subject As String
    Public Property Email_Subject() As String
        Get
            Return _Email_Subject
        End Get
        Set(ByVal value As String)
            _Email_Subject = value
        End Set
    End Property

    ''' <summary>
    ''' No range check is made, so any Integer is accepted even though only 0 to 65535 are usable
    ''' TCP ports.
    ''' </summary>
    Private _ListenPort As Integer
    Public Property ListenPort() As Integer
        Get
            Return _ListenPort
        End Get
        Set(ByVal value As Integer)
            _ListenPort = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at d_TagActivityBackupLogStopTime and is otherwise only set by other code. Nothing
    ''' here compares it against the clock.
    ''' </summary>
    Private _TagActivityBackupLogStopTime As DateTime
    Public Property TagActivityBackupLogStopTime() As DateTime
        Get
            Return _TagActivityBackupLogStopTime
        End Get
        Set(ByVal value As DateTime)
            _TagActivityBackupLogStopTime = value
        End Set
    End Property

    ''' <summary>
    ''' Bounds and WindowState together record the main window's placement. The default Bounds has
    ''' zero location and zero size.
    ''' </summary>
    Private _Bounds As Rectangle
    Public Property Bounds() As Rectangle
        Get
            Return _Bounds
        End Get
        Set(ByVal value As Rectangle)
            _Bounds = value
        End Set
    End Property

    Private _WindowState As FormWindowState
    Public Property WindowState() As FormWindowState
        Get
            Return _WindowState
        End Get
        Set(ByVal value As FormWindowState)
            _WindowState = value
        End Set
    End Property

    Private _RFIDExportBackupLogStopTime As DateTime
    Public Property RFIDExportBackupLogStopTime() As DateTime
        Get
            Return _RFIDExportBackupLogStopTime
        End Get
        Set(ByVal value As DateTime)
            _RFIDExportBackupLogStopTime = value
        End Set
    End Property

    Private _KeepWindowOnTop As Boolean
    Public Property KeepWindowOnTop() As Boolean
        Get
            Return _KeepWindowOnTop
        End Get
        Set(ByVal value As Boolean)
            _KeepWindowOnTop = value
        End Set
    End Property

    Private _StationViewOrder As String
    Public Property StationViewOrder() As String
        Get
            Return _StationViewOrder
        End Get
        Set(ByVal value As String)
            _StationViewOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Stored exactly as given; no trimming or duplicate removal is applied to the comma-separated
    ''' names.
    ''' </summary>
    Private _SnapshotTableNames As String
    Public Property SnapshotTableNames() As String
        Get
            Return _SnapshotTableNames
        End Get
        Set(ByVal value As String)
            _SnapshotTableNames = value
        End Set
    End Property

    Private _SnapshotSrcSqlDataSource As String
    Public Property SnapshotSrcSqlDataSource() As String
        Get
            Return _SnapshotSrcSqlDataSource
        End Get
        Set(ByVal value As String)
            _SnapshotSrcSqlDataSource = value
        End Set
    End Property

    Private _SnapshotSrcSqlInitialCatalog As String
    Public Property SnapshotSrcSqlInitialCatalog() As String
        Get
            Return _SnapshotSrcSqlInitialCatalog
        End Get
        Set(ByVal value As String)
            _SnapshotSrcSqlInitialCatalog = value
        End Set
    End Property

    Private _SnapshotSrcSqlIntegratedSecurity As Boolean
    Public Property SnapshotSrcSqlIntegratedSecurity() As Boolean
        Get
            Return _SnapshotSrcSqlIntegratedSecurity
        End Get
        Set(ByVal value As Boolean)
            _SnapshotSrcSqlIntegratedSecurity = value
        End Set
    End Property

    Private _SnapshotSrcSqlUser As String
    Public Property SnapshotSrcSqlUser() As String
        Get
            Return _SnapshotSrcSqlUser
        End Get
        Set(ByVal value As String)
            _SnapshotSrcSqlUser = value
        End Set
    End Property

    ''' <summary>
    ''' One of the four properties named in PropertiesToEncrypt. Renaming it without updating that
    ''' string means it is no longer in the list and would be written unencrypted.
    ''' </summary>
    Private _SnapshotSrcSqlPassword As String
    Public Property SnapshotSrcSqlPassword() As String
        Get
            Return _SnapshotSrcSqlPassword
        End Get
        Set(ByVal value As String)
            _SnapshotSrcSqlPassword = value
        End Set
    End Property

    Private _SnapshotDstSqlDataSource As String
    Public Property SnapshotDstSqlDataSource() As String
        Get
            Return _SnapshotDstSqlDataSource
        End Get
        Set(ByVal value As String)
            _SnapshotDstSqlDataSource = value
        End Set
    End Property

    Private _SnapshotDstSqlInitialCatalog As String
    Public Property SnapshotDstSqlInitialCatalog() As String
        Get
            Return _SnapshotDstSqlInitialCatalog
        End Get
        Set(ByVal value As String)
            _SnapshotDstSqlInitialCatalog = value
        End Set
    End Property

    Private _SnapshotDstSqlIntegratedSecurity As Boolean
    Public Property SnapshotDstSqlIntegratedSecurity() As Boolean
        Get
            Return _SnapshotDstSqlIntegratedSecurity
        End Get
        Set(ByVal value As Boolean)
            _SnapshotDstSqlIntegratedSecurity = value
        End Set
    End Property

    Private _SnapshotDstSqlUser As String
    Public Property SnapshotDstSqlUser() As String
        Get
            Return _SnapshotDstSqlUser
        End Get
        Set(ByVal value As String)
            _SnapshotDstSqlUser = value
        End Set
    End Property

    ''' <summary>
    ''' Also listed in PropertiesToEncrypt, so its name must stay in step with that string.
    ''' </summary>
    Private _SnapshotDstSqlPassword As String
    Public Property SnapshotDstSqlPassword() As String
        Get
            Return _SnapshotDstSqlPassword
        End Get
        Set(ByVal value As String)
            _SnapshotDstSqlPassword = value
        End Set
    End Property

    Private _ExportSqlDataSource As String
    Public Property ExportSqlDataSource() As String
        Get
            Return _ExportSqlDataSource
        End Get
        Set(ByVal value As String)
            _ExportSqlDataSource = value
        End Set
    End Property

    Private _ExportSqlInitialCatalog As String
    Public Property ExportSqlInitialCatalog() As String
        Get
            Return _ExportSqlInitialCatalog
        End Get
        Set(ByVal value As String)
            _ExportSqlInitialCatalog = value
        End Set
    End Property

    Private _ExportSqlIntegratedSecurity As Boolean
    Public Property ExportSqlIntegratedSecurity() As Boolean
        Get
            Return _ExportSqlIntegratedSecurity
        End Get
        Set(ByVal value As Boolean)
            _ExportSqlIntegratedSecurity = value
        End Set
    End Property

    Private _ExportSqlUser As String
    Public Property ExportSqlUser() As String
        Get
            Return _ExportSqlUser
        End Get
        Set(ByVal value As String)
            _ExportSqlUser = value
        End Set
    End Property

    ''' <summary>
    ''' Also listed in PropertiesToEncrypt, so its name must stay in step with that string.
    ''' </summary>
    Private _ExportSqlPassword As String
    Public Property ExportSqlPassword() As String
        Get
            Return _ExportSqlPassword
        End Get
        Set(ByVal value As String)
            _ExportSqlPassword = value
        End Set
    End Property

    Private _CabineTrackSqlDataSource As String
    Public Property CabineTrackSqlDataSource() As String
        Get
            Return _CabineTrackSqlDataSource
        End Get
        Set(ByVal value As String)
            _CabineTrackSqlDataSource = value
        End Set
    End Property

    Private _CabineTrackSqlInitialCatalog As String
    Public Property CabineTrackSqlInitialCatalog() As String
        Get
            Return _CabineTrackSqlInitialCatalog
        End Get
        Set(ByVal value As String)
            _CabineTrackSqlInitialCatalog = value
        End Set
    End Property

    Private _CabineTrackSqlIntegratedSecurity As Boolean
    Public Property CabineTrackSqlIntegratedSecurity() As Boolean
        Get
            Return _CabineTrackSqlIntegratedSecurity
        End Get
        Set(ByVal value As Boolean)
            _CabineTrackSqlIntegratedSecurity = value
        End Set
    End Property

    Private _CabineTrackSqlUser As String
    Public Property CabineTrackSqlUser() As String
        Get
            Return _CabineTrackSqlUser
        End Get
        Set(ByVal value As String)
            _CabineTrackSqlUser = value
        End Set
    End Property

    ''' <summary>
    ''' Also listed in PropertiesToEncrypt, so its name must stay in step with that string.
    ''' </summary>
    Private _CabineTrackSqlPassword As String
    Public Property CabineTrackSqlPassword() As String
        Get
            Return _CabineTrackSqlPassword
        End Get
        Set(ByVal value As String)
            _CabineTrackSqlPassword = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Overwrites every property with its d_ constant, whatever was loaded before. Calling it on a
    ''' loaded instance discards the loaded values in memory, and they stay lost if the object is
    ''' then saved. The assignments are independent of each other, so their order does not matter.
    ''' </summary>
    Public Sub SetDefaults()
        SettingsUpgraded = d_SettingsUpgraded
        MinimizeToSysTray = d_MinimizeToSysTray
        Email_Enabled = d_Email_Enabled
        Email_SMTPServerName = d_Email_SMTPServerName
        Email_FromAddress = d_Email_FromAddress
        Email_ToAddress = d_Email_ToAddress
        Email_Subject = d_Email_Subject
        ListenPort = d_ListenPort
        TagActivityBackupLogStopTime = d_TagActivityBackupLogStopTime
        Bounds = d_Bounds
        WindowState = d_WindowState
        RFIDExportBackupLogStopTime = d_RFIDExportBackupLogStopTime
        KeepWindowOnTop = d_KeepWindowOnTop
        StationViewOrder = d_StationViewOrder
        SnapshotTableNames = d_SnapshotTableNames
        SnapshotSrcSqlDataSource = d_SnapshotSrcSqlDataSource
        SnapshotSrcSqlInitialCatalog = d_SnapshotSrcSqlInitialCatalog
        SnapshotSrcSqlIntegratedSecurity = d_SnapshotSrcSqlIntegratedSecurity
        SnapshotSrcSqlUser = d_SnapshotSrcSqlUser
        SnapshotSrcSqlPassword = d_SnapshotSrcSqlPassword
        SnapshotDstSqlDataSource = d_SnapshotDstSqlDataSource
        SnapshotDstSqlInitialCatalog = d_SnapshotDstSqlInitialCatalog
        SnapshotDstSqlIntegratedSecurity = d_SnapshotDstSqlIntegratedSecurity
        SnapshotDstSqlUser = d_SnapshotDstSqlUser
        SnapshotDstSqlPassword = d_SnapshotDstSqlPassword
        ExportSqlDataSource = d_ExportSqlDataSource
        ExportSqlInitialCatalog = d_ExportSqlInitialCatalog
        ExportSqlIntegratedSecurity = d_ExportSqlIntegratedSecurity
        ExportSqlUser = d_ExportSqlUser
        ExportSqlPassword = d_ExportSqlPassword
        CabineTrackSqlDataSource = d_CabineTrackSqlDataSource
        CabineTrackSqlInitialCatalog = d_CabineTrackSqlInitialCatalog
        CabineTrackSqlIntegratedSecurity = d_CabineTrackSqlIntegratedSecurity
        CabineTrackSqlUser = d_CabineTrackSqlUser
        CabineTrackSqlPassword = d_CabineTrackSqlPassword
    End Sub

    ''' <summary>
    ''' Called by the base class to obtain the storage provider for sectionName. The configData
    ''' argument is not used; the provider is always a JSON file provider typed to AppConfig.
    ''' </summary>
    Protected Overrides Function OnCreateDefaultProvider(ByVal sectionName As String, ByVal configData As Object) As Westwind.Utilities.Configuration.IConfigurationProvider

        Const FileName As String = "Configuration.json"
        ' LocalUserAppDataPath is built from the application's company, product and version
        ' information. The folder is created before the provider is handed a file path inside it,
        ' and a different version yields a different folder and therefore a separate
        ' Configuration.json.
        If Not System.IO.Directory.Exists(Application.LocalUserAppDataPath) Then
            System.IO.Directory.CreateDirectory(Application.LocalUserAppDataPath)
        End If

        ' Typing the provider to AppConfig lets it serialize and deserialize this class's public
        ' properties directly to and from the JSON file.
        Dim Provider As New Westwind.Utilities.Configuration.JsonFileConfigurationProvider(Of AppConfig)()

        ' This is the only place JsonConfigFilePath is assigned, so it reflects the file in use
        ' only after the provider has been created.
        Me.JsonConfigFilePath = System.IO.Path.Combine(Application.LocalUserAppDataPath, FileName)

        ' The section name comes straight from the caller rather than from HostSectionName.
        Provider.ConfigurationSection = sectionName
        Provider.JsonConfigurationFile = Me.JsonConfigFilePath

        With Provider
            ' The names must match the password property names exactly, comma-separated. The same
            ' EncryptionKey is used when writing and when reading, so values written under one key
            ' cannot be decrypted after the key changes, and the stored passwords would have to be
            ' entered again.
            .PropertiesToEncrypt = "SnapshotSrcSqlPassword,SnapshotDstSqlPassword,ExportSqlPassword,CabineTrackSqlPassword"
            .EncryptionKey = "<encryption-key>"
        End With

        ' The base class uses the returned provider for all reads and writes of this
        ' configuration.
        Return Provider

    End Function

End Class
End Namespace
