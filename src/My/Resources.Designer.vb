Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>Strongly typed access to My/Resources.resx.</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        ''' <summary>SELECT stname, description, dbcode, alias FROM Stations</summary>
        Friend ReadOnly Property SelectStationsCommand() As String
            Get
                Return ResourceManager.GetString("SelectStationsCommand", resourceCulture)
            End Get
        End Property

        ''' <summary>INSERT INTO EventLog (timestamp, level, message) VALUES ({0}, {1}, '{2}')</summary>
        Friend ReadOnly Property LogCommands() As String
            Get
                Return ResourceManager.GetString("LogCommands", resourceCulture)
            End Get
        End Property

        ''' <summary>UPDATE Stations SET description = {1}, dbcode = {2}, alias = {3} WHERE stname = {0}</summary>
        Friend ReadOnly Property UpdateStationCommands() As String
            Get
                Return ResourceManager.GetString("UpdateStationCommands", resourceCulture)
            End Get
        End Property

        ''' <summary>DELETE FROM Stations WHERE stname = {0}</summary>
        Friend ReadOnly Property DeleteStationCommands() As String
            Get
                Return ResourceManager.GetString("DeleteStationCommands", resourceCulture)
            End Get
        End Property

        ''' <summary>INSERT INTO Stations (stname, description, dbcode, alias) VALUES ({0}, {1}, {2}, {3})</summary>
        Friend ReadOnly Property InsertStationCommand() As String
            Get
                Return ResourceManager.GetString("InsertStationCommand", resourceCulture)
            End Get
        End Property

        ''' <summary>INSERT INTO TagObservations (timestamp, tagid, appid, subappid, appname, antennaport, rssi, readcount, phase, firstreadtime, freqchan, session, pc, stationname, readerid, antenna, direction, groupid, location, userid, locationcode, defectcode, comment, providerbasedscrap, code3, code4) VALUES ({0})</summary>
        Friend ReadOnly Property InsertTagObsCommand() As String
            Get
                Return ResourceManager.GetString("InsertTagObsCommand", resourceCulture)
            End Get
        End Property

        ''' <summary>Error saving to the database: {0}</summary>
        Friend ReadOnly Property Msg_ErrorSavingToDatabase() As String
            Get
                Return ResourceManager.GetString("Msg_ErrorSavingToDatabase", resourceCulture)
            End Get
        End Property

        ''' <summary>Error deleting the station from the database: {0}</summary>
        Friend ReadOnly Property Msg_ErrorDeletingStationFromIGS() As String
            Get
                Return ResourceManager.GetString("Msg_ErrorDeletingStationFromIGS", resourceCulture)
            End Get
        End Property

        ''' <summary>Error processing a tag observation: {0}</summary>
        Friend ReadOnly Property Msg_ErrorProcessingTagObservation() As String
            Get
                Return ResourceManager.GetString("Msg_ErrorProcessingTagObservation", resourceCulture)
            End Get
        End Property

        ''' <summary>No connection to the database.</summary>
        Friend ReadOnly Property Msg_NoConnectionToDatabase() As String
            Get
                Return ResourceManager.GetString("Msg_NoConnectionToDatabase", resourceCulture)
            End Get
        End Property

        ''' <summary>A name is required.</summary>
        Friend ReadOnly Property STATION_NAME() As String
            Get
                Return ResourceManager.GetString("STATION_NAME", resourceCulture)
            End Get
        End Property

        ''' <summary>Enter a description of the station.</summary>
        Friend ReadOnly Property EDIT_STATION_PLATFORM_MESSAGE() As String
            Get
                Return ResourceManager.GetString("EDIT_STATION_PLATFORM_MESSAGE", resourceCulture)
            End Get
        End Property

        ''' <summary>A station named '{0}' already exists.</summary>
        Friend ReadOnly Property EDIT_STATION_EXIST_MESSAGE() As String
            Get
                Return ResourceManager.GetString("EDIT_STATION_EXIST_MESSAGE", resourceCulture)
            End Get
        End Property

        ''' <summary>The IP address {0} is already used by another station, so station '{1}' cannot use it.</summary>
        Friend ReadOnly Property EDIT_STATION_EXIST_IP_MESSAGE() As String
            Get
                Return ResourceManager.GetString("EDIT_STATION_EXIST_IP_MESSAGE", resourceCulture)
            End Get
        End Property

        ''' <summary>Warning</summary>
        Friend ReadOnly Property WARNING_TITLE() As String
            Get
                Return ResourceManager.GetString("WARNING_TITLE", resourceCulture)
            End Get
        End Property

        ''' <summary>The station alias is empty. Save the station without an alias?</summary>
        Friend ReadOnly Property STATION_ALIAS_EMPTY() As String
            Get
                Return ResourceManager.GetString("STATION_ALIAS_EMPTY", resourceCulture)
            End Get
        End Property
    End Module

End Namespace
