Imports System.Runtime.CompilerServices
Imports RenleTro.CabineTRACK.Lordezo
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.Data
Imports RenleTro.Logger
Imports App

Namespace CabineTRACK_Host_App
''' <summary>
''' The DBManager class provides access to the station and
''' tag observation database
''' </summary>
Public Class DBManager
    Inherits SqlConnectionManager

#Region " * * *     P R I V A T E    M E M B E R S     * * * "

    'Holds the last known state of the database connection
    Private vblnLastConnectionState As Boolean = EmbeddedResourceReader.ReadInt32(848) <> 0

    'Holds path to save DB backup logs
    Private ReadOnly strLogDirPath As String = IO.Path.Combine(Application.StartupPath, EmbeddedStringReader.ReadString(3219))

    'Holds the instance of the DatabaseManager
    Private Shared objDBManager As DBManager = New DBManager

#End Region

#Region " * * *     P R O T E C T E D    B A S E    C L A S S    S T U F F     * * * "

    ''' <summary>
    ''' Protected base class constructor, so this class cannot
    ''' be instantiated from outside (use DBManager.GetInstance)
    ''' </summary>
    Protected Sub New()

    End Sub

#End Region

    ''' <summary>
    ''' Get the shared instance of DBManager
    ''' </summary>
    Public Shared Function GetInstance() As DBManager
        ' Returns the one instance built by the shared field initializer. All public methods below
        ' are Synchronized instance methods, so callers that share this instance run one database
        ' call at a time on it.
        Return objDBManager
    End Function

#Region " * * *     C O N F I G U R A T I O N     M E T H O D S     * * * "

    ''' <summary>
    ''' Query the database for the list of stations
    ''' </summary>
    ''' <returns>The list of StationConfig</returns>
    ''' <remarks>Synchronized blocking method</remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function GetStationList() As List(Of StationConfig)
        ' The list is created before the connection check, so a lost connection gives an empty
        ' list rather than Nothing, and callers can iterate the result without a null check.
        Dim lstStations As New List(Of StationConfig)

        ' EnsureConnection also updates the remembered connection state and logs a loss of
        ' connection, which is why every public method calls it before doing any work.
        If EnsureConnection() = False Then
            Return (lstStations)
        End If

        Try
            ' The query text is a stored string run through the base class's SqlExecuteReader. If
            ' this call throws, the outermost handler logs it and the list is returned still
            ' empty.
            Dim objReader As SqlClient.SqlDataReader = SqlExecuteReader(EmbeddedStringReader.ReadString(858))
            Dim objStation As StationConfig

            ' This middle Try owns the reader. Its Finally closes the reader whether the loop ends
            ' normally, a Read call throws, or a row fails.
            Try
                Do While objReader.Read()
                    objStation = New StationConfig

                    ' Each row is decoded inside its own Try, so a bad row is logged and skipped
                    ' while the rows after it are still read.
                    Try
                        ' Each column is fetched by a stored name, converted with CStr and passed
                        ' to MacUrlDecode with a second argument and a flag. CStr on a DBNull
                        ' column throws, and that exception lands in the per-row handler.
                        objStation.Name = CabineTRACK_Host_App.Utility.MacUrlDecode(CStr(objReader(EmbeddedStringReader.ReadString(903))) _
                         , EmbeddedStringReader.ReadString(912) _
                         , EmbeddedResourceReader.ReadInt32(308) <> 0)

                        objStation.Description = CabineTRACK_Host_App.Utility.MacUrlDecode(CStr(objReader(EmbeddedStringReader.ReadString(923))) _
                         , "" _
                         , EmbeddedResourceReader.ReadInt32(312) <> 0)

                        objStation.EpcIdScheme = CabineTRACK_Host_App.Utility.MacUrlDecode(CStr(objReader(EmbeddedStringReader.ReadString(946))) _
                         , EmbeddedStringReader.ReadString(965) _
                         , EmbeddedResourceReader.ReadInt32(316) <> 0)

                        objStation.StationAlias = CabineTRACK_Host_App.Utility.MacUrlDecode(CStr(objReader(EmbeddedStringReader.ReadString(980))) _
                         , Nothing _
                         , EmbeddedResourceReader.ReadInt32(320) <> 0)

                        ' Add runs only after all four fields have decoded, so the list never
                        ' holds a partly filled StationConfig.
                        lstStations.Add(objStation)

                    Catch ex As Exception
                        ' Uses the same stored message as the two outer handlers but its own level
                        ' value. After logging, the loop carries on with the next row.
                        g_Logger.Log( _
                          CType(EmbeddedResourceReader.ReadInt32(324), LogLevel) _
                          , EmbeddedStringReader.ReadString(1005) _
                          , ex)

                    End Try
                Loop


            Catch ex As Exception
                ' A failure inside Read itself ends the loop. Rows added before the failure are
                ' kept and returned.
                g_Logger.Log( _
                  CType(EmbeddedResourceReader.ReadInt32(336), LogLevel) _
                  , EmbeddedStringReader.ReadString(1005) _
                  , ex)

            Finally
                ' Close runs before control reaches the outer Catch, so the reader is closed
                ' before any outer error is logged.
                objReader.Close()

            End Try

        Catch ex As Exception
            ' Reached when SqlExecuteReader throws, at which point the list is still empty.
            g_Logger.Log( _
                 CType(EmbeddedResourceReader.ReadInt32(348), LogLevel) _
                 , EmbeddedStringReader.ReadString(1005) _
                 , ex)

        End Try

        ' Callers get the same empty list for an empty table as for a failed connection or query.
        Return (lstStations)

    End Function

#End Region

#Region " * * *     U S E R     M E S S A G E     M E T H O D S     * * * "

    ''' <summary>
    ''' Write an event to the database
    ''' </summary>
    ''' <returns>Success/Failure boolean</returns>
    ''' <remarks>Synchronized blocking method</remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function LogEvent( _
      ByVal Timestamp As DateTime _
      , ByVal Level As String _
      , ByVal Message As String _
    ) As Boolean
        ' On a lost connection the method returns a stored flag without building the statement.
        ' Unlike tag observations, nothing is written to a backup file here.
        If EnsureConnection() = False Then
            Return (EmbeddedResourceReader.ReadInt32(360) <> 0)
        End If

        Try
            ' Fills a stored format string with timestamp, level and message, in that order. The
            ' timestamp is formatted with a stored pattern. The other two values each get an
            ' integer and a flag, and one stored substring in the message is replaced by another
            ' before formatting.
            Dim strSql As String = String.Format( _
              EmbeddedStringReader.ReadString(1090) _
              , CabineTRACK_Host_App.Utility.MacFormatData(Timestamp, EmbeddedStringReader.ReadString(1246), EmbeddedResourceReader.ReadInt32(364) <> 0) _
              , CabineTRACK_Host_App.Utility.MacFormatData(Level, EmbeddedResourceReader.ReadInt32(368), EmbeddedResourceReader.ReadInt32(372) <> 0) _
              , CabineTRACK_Host_App.Utility.MacFormatData(Message.Replace(EmbeddedStringReader.ReadString(1293), EmbeddedStringReader.ReadString(1296)) _
              , EmbeddedResourceReader.ReadInt32(376), EmbeddedResourceReader.ReadInt32(380) <> 0) _
            )

            ' The result is True only when Execute's return equals a stored integer. Any other
            ' count gives False.
            Return (Execute(strSql) = EmbeddedResourceReader.ReadInt32(384))

        Catch ex As Exception
            ' Exceptions from formatting or from Execute are logged here, and the method then
            ' falls through to the stored result below.
            g_Logger.Log( _
                  CType(EmbeddedResourceReader.ReadInt32(388), LogLevel) _
                  , EmbeddedStringReader.ReadString(1301) _
                  , ex)

        End Try

        Return (EmbeddedResourceReader.ReadInt32(400) <> 0)
    End Function

#End Region

#Region " * * *     S T A T I O N     C O N F I G     M E T H O D S     * * * "

    ''' <summary>
    ''' Update an existing Station in the database
    ''' </summary>
    ''' <param name="StnInfo">Station to update</param>
    ''' <returns>Success/Failure boolean</returns>
    ''' <remarks>Synchronized blocking method</remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UpdateStation( _
      ByVal StnInfo As StationConfig _
    ) As Boolean
        ' Same guard as the other public methods: no statement is built while the connection is
        ' down.
        If EnsureConnection() = False Then
            Return (EmbeddedResourceReader.ReadInt32(404) <> 0)
        End If

        Try
            ' The arguments fill this stored format string's placeholders in the order Name,
            ' Description, EpcIdScheme, StationAlias. The stored text must use that same order, or
            ' values land in the wrong columns.
            Dim strSql As String = EmbeddedStringReader.ReadString(1374)

            strSql = String.Format( _
              strSql _
              , CabineTRACK_Host_App.Utility.MacFormatData(StnInfo.Name, EmbeddedResourceReader.ReadInt32(416), EmbeddedResourceReader.ReadInt32(420) <> 0) _
              , CabineTRACK_Host_App.Utility.MacFormatData(StnInfo.Description, EmbeddedResourceReader.ReadInt32(428), EmbeddedResourceReader.ReadInt32(432) <> 0) _
              , CabineTRACK_Host_App.Utility.MacFormatData(StnInfo.EpcIdScheme, EmbeddedResourceReader.ReadInt32(440), EmbeddedResourceReader.ReadInt32(444) <> 0) _
              , CabineTRACK_Host_App.Utility.MacFormatData(StnInfo.StationAlias, EmbeddedResourceReader.ReadInt32(452), EmbeddedResourceReader.ReadInt32(456) <> 0) _
            )

            ' Success depends only on Execute's return matching a stored integer. The row to
            ' change is chosen by the stored statement text.
            Return (Execute(strSql) = EmbeddedResourceReader.ReadInt32(460))

        Catch ex As Exception
            ' Logs the exception, then falls through to the stored result below instead of
            ' rethrowing.
            g_Logger.Log( _
                 CType(EmbeddedResourceReader.ReadInt32(464), LogLevel) _
                 , EmbeddedStringReader.ReadString(1558) _
                 , ex)

        End Try

        Return (EmbeddedResourceReader.ReadInt32(476) <> 0)
    End Function

    ''' <summary>
    ''' Add a new Station to the database
    ''' </summary>
    ''' <param name="StnInfo">Station to add</param>
    ''' <returns>Success/Failure boolean</returns>
    ''' <remarks>Synchronized blocking method</remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function AddStation( _
      ByVal StnInfo As StationConfig _
      , ByVal SeqNum As Integer _
    ) As Boolean
        ' Checks the connection here because InsertStation performs no connection check of its
        ' own.
        If EnsureConnection() = False Then
            Return (EmbeddedResourceReader.ReadInt32(480) <> 0)
        End If


        ' InsertStation catches its own exceptions and returns a Boolean. That lets this method
        ' map the outcome to one of two stored flags without a Try.
        If InsertStation(StnInfo) = False Then
            Return (EmbeddedResourceReader.ReadInt32(484) <> 0)
        Else
            Return (EmbeddedResourceReader.ReadInt32(488) <> 0)
        End If


    End Function

    ''' <summary>
    ''' Delete an existing Station from the database
    ''' </summary>
    ''' <param name="Name">Station name to delete</param>
    ''' <returns>Success/Failure boolean</returns>
    ''' <remarks>Synchronized blocking method</remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function DeleteStation(ByVal Name As String) As Boolean
        ' Same connection guard as UpdateStation.
        If EnsureConnection() = False Then
            Return (EmbeddedResourceReader.ReadInt32(492) <> 0)
        End If

        Try
            ' Name is the only value formatted into the delete statement, so it alone selects what
            ' the statement affects.
            Dim strSql As String = _
              String.Format( _
                EmbeddedStringReader.ReadString(1641) _
                , CabineTRACK_Host_App.Utility.MacFormatData(Name, EmbeddedResourceReader.ReadInt32(496), EmbeddedResourceReader.ReadInt32(500) <> 0) _
              )

            ' As with the other writes, success means Execute's return equals a stored integer.
            Return (Execute(strSql) = EmbeddedResourceReader.ReadInt32(504))

        Catch ex As Exception
            ' Logs the exception and falls through to the stored result below.
            g_Logger.Log( _
                 CType(EmbeddedResourceReader.ReadInt32(508), LogLevel) _
                 , EmbeddedStringReader.ReadString(1716) _
                 , ex)

        End Try

        Return (EmbeddedResourceReader.ReadInt32(520) <> 0)
    End Function

#Region " * * *     T A G     O B S E R V A T I O N     M E T H O D S     * * * "

    ''' <summary>
    ''' Insert a TagObservation into the database
    ''' </summary>
    ''' <param name="TagObs">TagObservation to insert</param>
    ''' <returns>Success/Failure boolean</returns>
    ''' <remarks>Synchronized blocking method</remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function InsertTagObservation( _
    ByVal TagObs As TagObservation _
) As Boolean

        ' Starts from a stored value. It is reassigned only when the connection check passes and
        ' Execute runs, so an exception before that leaves this value for the backup check at the
        ' end.
        Dim vblnResult As Boolean = EmbeddedResourceReader.ReadInt32(524) <> 0
        ' Stays Nothing if an exception happens before the statement is built. The backup step
        ' uses that to write the observation's text form instead.
        Dim strInsertSQL As String = Nothing

        Try
            ' Values are gathered in four arrays, one per column group, and combined in a fixed
            ' order at the end. Each array's size and each slot index come from stored integers,
            ' so column order depends on those values and the stored statement together.
            Dim arrColumns As String() = _
                New String(EmbeddedResourceReader.ReadInt32(528) - 1) {}

            'Generate the SQL
            arrColumns(EmbeddedResourceReader.ReadInt32(532)) = CabineTRACK_Host_App.Utility.MacFormatData(TagObs.Timestamp, EmbeddedStringReader.ReadString(1246), EmbeddedResourceReader.ReadInt32(536) <> 0)
            ' The tag is stored through CStr, so its string conversion is what reaches the
            ' statement, alongside the timestamp in the same group.
            arrColumns(EmbeddedResourceReader.ReadInt32(540)) = CabineTRACK_Host_App.Utility.MacFormatData(CStr(TagObs.Tag), EmbeddedResourceReader.ReadInt32(544), EmbeddedResourceReader.ReadInt32(548) <> 0)

            ' Keeps a reference to this first group. arrColumns is reassigned to a new array for
            ' each later group, so this one is not overwritten.
            Dim arrRFIDHandlerColumns As String() = arrColumns

            ' Only a CALVENEX96 tag supplies the second group. TryCast returns Nothing for any
            ' other tag type, and for a Nothing tag.
            Dim objEpc96 As CALVENEX96 = TryCast(TagObs.Tag, CALVENEX96)
            Dim arrCALVENEX96Columns As String()

            ' Filter, Partition and ObjectClass go through CUShort before formatting. The rest are
            ' passed with or without extra arguments as shown.
            If objEpc96 IsNot Nothing Then
                arrColumns = _
                    New String(EmbeddedResourceReader.ReadInt32(552) - 1) {}
                arrColumns(EmbeddedResourceReader.ReadInt32(556)) = CabineTRACK_Host_App.Utility.MacFormatData(CUShort(objEpc96.Filter))
                arrColumns(EmbeddedResourceReader.ReadInt32(560)) = CabineTRACK_Host_App.Utility.MacFormatData(CUShort(objEpc96.Partition))
                arrColumns(EmbeddedResourceReader.ReadInt32(564)) = CabineTRACK_Host_App.Utility.MacFormatData(objEpc96.CompanyPrefix, EmbeddedResourceReader.ReadInt32(568), EmbeddedResourceReader.ReadInt32(572) <> 0)
                arrColumns(EmbeddedResourceReader.ReadInt32(576)) = CabineTRACK_Host_App.Utility.MacFormatData(CUShort(objEpc96.ObjectClass))
                arrColumns(EmbeddedResourceReader.ReadInt32(580)) = CabineTRACK_Host_App.Utility.MacFormatData(objEpc96.SerialNumber)
                arrColumns(EmbeddedResourceReader.ReadInt32(584)) = CabineTRACK_Host_App.Utility.MacFormatData(objEpc96.ItemReferenceAndAssetType)
                arrColumns(EmbeddedResourceReader.ReadInt32(588)) = CabineTRACK_Host_App.Utility.MacFormatData(objEpc96.TempScrap)
                arrColumns(EmbeddedResourceReader.ReadInt32(592)) = CabineTRACK_Host_App.Utility.MacFormatData(objEpc96.ProgrammedDateTime, EmbeddedStringReader.ReadString(1246) _
                , EmbeddedResourceReader.ReadInt32(596) <> 0)
                arrColumns(EmbeddedResourceReader.ReadInt32(600)) = CabineTRACK_Host_App.Utility.MacFormatData(objEpc96.MaintCycles)
                arrColumns(EmbeddedResourceReader.ReadInt32(604)) = CabineTRACK_Host_App.Utility.MacFormatData(objEpc96.RefurbCycles)
                arrColumns(EmbeddedResourceReader.ReadInt32(608)) = CabineTRACK_Host_App.Utility.MacFormatData(objEpc96.LocIdRaw)

                arrCALVENEX96Columns = arrColumns
            Else
                ' For any other tag the second group still exists, with every slot set to one
                ' stored string. The total number of values is therefore the same for every tag
                ' type.
                arrCALVENEX96Columns = _
                    New String(EmbeddedResourceReader.ReadInt32(612) - 1) {}
                ' The loop runs from a stored start index to Length minus a stored amount, which
                ' decides how many slots receive the filler string.
                For intIndex As Integer = EmbeddedResourceReader.ReadInt32(616) To arrCALVENEX96Columns.Length - EmbeddedResourceReader.ReadInt32(620)
                    arrCALVENEX96Columns(intIndex) = EmbeddedStringReader.ReadString(1799)
                Next
            End If

            ' Third group: station name, reader id, antenna and last good read.
            arrColumns = _
                 New String(EmbeddedResourceReader.ReadInt32(628) - 1) {}
            arrColumns(EmbeddedResourceReader.ReadInt32(632)) = CabineTRACK_Host_App.Utility.MacFormatData(TagObs.StationName, EmbeddedResourceReader.ReadInt32(636), EmbeddedResourceReader.ReadInt32(640) <> 0)
            arrColumns(EmbeddedResourceReader.ReadInt32(644)) = CabineTRACK_Host_App.Utility.MacFormatData(TagObs.ReaderId)
            arrColumns(EmbeddedResourceReader.ReadInt32(648)) = CabineTRACK_Host_App.Utility.MacFormatData(TagObs.Antenna)
            arrColumns(EmbeddedResourceReader.ReadInt32(652)) = CabineTRACK_Host_App.Utility.MacFormatData(TagObs.LastGoodRead, EmbeddedResourceReader.ReadInt32(656) <> 0)
            Dim arrReaderColumns As String() = arrColumns

            ' Fourth group: location, user, codes, comment and the scrap flag taken from the
            ' observation.
            arrColumns = _
                 New String(EmbeddedResourceReader.ReadInt32(660) - 1) {}
            arrColumns(EmbeddedResourceReader.ReadInt32(664)) = CabineTRACK_Host_App.Utility.MacFormatData(TagObs.Location, EmbeddedResourceReader.ReadInt32(668), EmbeddedResourceReader.ReadInt32(672) <> 0)
            arrColumns(EmbeddedResourceReader.ReadInt32(676)) = CabineTRACK_Host_App.Utility.MacFormatData(TagObs.UserId, EmbeddedResourceReader.ReadInt32(680), EmbeddedResourceReader.ReadInt32(684) <> 0)
            arrColumns(EmbeddedResourceReader.ReadInt32(688)) = CabineTRACK_Host_App.Utility.MacFormatData(TagObs.LocationCode, EmbeddedResourceReader.ReadInt32(692), EmbeddedResourceReader.ReadInt32(696) <> 0)
            arrColumns(EmbeddedResourceReader.ReadInt32(700)) = CabineTRACK_Host_App.Utility.MacFormatData(TagObs.DefectCode, EmbeddedResourceReader.ReadInt32(704), EmbeddedResourceReader.ReadInt32(708) <> 0)
            arrColumns(EmbeddedResourceReader.ReadInt32(712)) = CabineTRACK_Host_App.Utility.MacFormatData(TagObs.Comment, EmbeddedResourceReader.ReadInt32(716), EmbeddedResourceReader.ReadInt32(720) <> 0)
            arrColumns(EmbeddedResourceReader.ReadInt32(724)) = CabineTRACK_Host_App.Utility.MacFormatData(TagObs.ProviderBasedScrap)
            Dim arrTagObservationColumns As String() = arrColumns

            ' The combined array is sized from a stored integer before the four groups are passed
            ' to ArrayEx.Append, in the order handler, tag, reader, observation. That call order
            ' sets the order of values in the final statement.
            arrColumns = _
                New String(EmbeddedResourceReader.ReadInt32(728) - 1) {}

            RenleTro.Utility.ArrayEx.Append(arrRFIDHandlerColumns, arrColumns)
            RenleTro.Utility.ArrayEx.Append(arrCALVENEX96Columns, arrColumns)
            RenleTro.Utility.ArrayEx.Append(arrReaderColumns, arrColumns)
            RenleTro.Utility.ArrayEx.Append(arrTagObservationColumns, arrColumns)

            ' All values are joined with a stored separator and placed into a single placeholder
            ' of the stored statement.
            strInsertSQL = _
            String.Format( _
            EmbeddedStringReader.ReadString(1808) _
            , String.Join(EmbeddedStringReader.ReadString(2484), arrColumns) _
            )

            ' The connection is checked only after the statement is built. On a lost connection
            ' strInsertSQL is therefore set, and the full statement goes to the backup file.
            If EnsureConnection() = True Then
                ' Success means Execute's return equals a stored integer.
                vblnResult = (Execute(strInsertSQL) = EmbeddedResourceReader.ReadInt32(732))
            End If

        Catch ex As Exception
            ' Exceptions from building or executing are logged here. vblnResult keeps whatever
            ' value it had when the exception occurred.
            g_Logger.Log( _
                 CType(EmbeddedResourceReader.ReadInt32(736), LogLevel) _
                 , EmbeddedStringReader.ReadString(2487) _
                 , ex)

        End Try

        ' No connection, an exception, or an unexpected Execute count all route to the backup
        ' file.
        If vblnResult = False Then
            ' When the exception came before the statement existed, the observation's ToString,
            ' wrapped between two stored strings, is backed up instead.
            If (strInsertSQL Is Nothing) Then
                strInsertSQL = _
                 EmbeddedStringReader.ReadString(2584) & TagObs.ToString & EmbeddedStringReader.ReadString(2601)
            End If
            ' strInsertSQL is a String, so this calls the String overload of backupEvent, not the
            ' TagObservation one.
            backupEvent(strInsertSQL)

        End If

        Return (vblnResult)
    End Function
#End Region

    ''' <summary>
    ''' Insert a new Station into the database
    ''' </summary>
    ''' <param name="StnInfo">Station to insert</param>
    ''' <returns>Success/Failure boolean</returns>
    Private Function InsertStation(ByVal StnInfo As StationConfig) As Boolean
        ' Has no connection check of its own and relies on its caller, AddStation, having called
        ' EnsureConnection.
        Try
            ' Uses the same argument order as UpdateStation: Name, Description, EpcIdScheme,
            ' StationAlias.
            Dim strSql As String = EmbeddedStringReader.ReadString(2608)

            strSql = String.Format( _
                strSql _
                , CabineTRACK_Host_App.Utility.MacFormatData(StnInfo.Name, EmbeddedResourceReader.ReadInt32(756), EmbeddedResourceReader.ReadInt32(760) <> 0) _
                , CabineTRACK_Host_App.Utility.MacFormatData(StnInfo.Description, EmbeddedResourceReader.ReadInt32(768), EmbeddedResourceReader.ReadInt32(772) <> 0) _
                , CabineTRACK_Host_App.Utility.MacFormatData(StnInfo.EpcIdScheme, EmbeddedResourceReader.ReadInt32(780), EmbeddedResourceReader.ReadInt32(784) <> 0) _
                , CabineTRACK_Host_App.Utility.MacFormatData(StnInfo.StationAlias, EmbeddedResourceReader.ReadInt32(792), EmbeddedResourceReader.ReadInt32(796) <> 0) _
              )

            ' The Boolean returned here is what AddStation maps to its own stored result.
            Return (Execute(strSql) = EmbeddedResourceReader.ReadInt32(800))

        Catch ex As Exception
            ' Logs the exception and returns the stored value below, so AddStation never sees an
            ' exception from this method.
            g_Logger.Log( _
                 CType(EmbeddedResourceReader.ReadInt32(804), LogLevel) _
                 , EmbeddedStringReader.ReadString(2804) _
                 , ex)

        End Try

        Return (EmbeddedResourceReader.ReadInt32(816) <> 0)
    End Function

    ''' <summary>
    ''' Check to ensure we are connected to the database and log
    ''' when the connection has been lost.
    ''' </summary>
    ''' <returns>Flag indicating we are connected</returns>
    Private Function EnsureConnection() As Boolean
        ' Checks IsConnected on the shared instance rather than on Me.
        If objDBManager.IsConnected = False Then
            ' Logs only when the state remembered from the previous call is True. The assignment
            ' below then replaces that state.
            If vblnLastConnectionState Then
                g_Logger.Log( _
                 CType(EmbeddedResourceReader.ReadInt32(820), LogLevel) _
                 , EmbeddedStringReader.ReadString(2887))

            End If

            ' The remembered state is overwritten on every call, in both branches. That new value
            ' is exactly what the method returns.
            vblnLastConnectionState = EmbeddedResourceReader.ReadInt32(828) <> 0
        Else
            vblnLastConnectionState = EmbeddedResourceReader.ReadInt32(832) <> 0
        End If

        ' Callers use this return alone to decide whether to touch the database.
        Return (vblnLastConnectionState)
    End Function

    ''' <summary>
    ''' Backs up an event to a file
    ''' </summary>
    ''' <param name="TagObs">TagObservation to back up</param>
    Private Sub backupEvent(ByVal TagObs As TagObservation)
        ' Each overload passes a different stored event-type prefix. Each kind of backup therefore
        ' goes to its own file.
        logEventToFile(EmbeddedStringReader.ReadString(2986), TagObs.ToString)
    End Sub
    Private Sub backupEvent(ByVal strEvent As String)
        ' The statement (or text form) is written as given, one line per call.
        logEventToFile(EmbeddedStringReader.ReadString(3017), strEvent)
    End Sub
    Private Sub backupStationEvent(ByVal strEvent As String)
        ' Shares logEventToFile with the other overloads, differing only in its stored prefix.
        logEventToFile(EmbeddedStringReader.ReadString(3058), strEvent)
    End Sub

    ''' <summary>
    ''' Every backup overload funnels here. The file name is the event type, a stored separator,
    ''' today's date in a stored pattern and a stored extension, so each type gets a new file per
    ''' calendar day.
    ''' </summary>
    Private Sub logEventToFile(ByVal strEventType As String, ByVal strEvent As String)
        ' Write failures are logged and never thrown, so a backup problem does not change the
        ' result InsertTagObservation returns.
        Try
            ' Check existence of log directory
            If Not (IO.Directory.Exists(strLogDirPath)) Then
                ' CreateDirectory also creates any missing parent folders of the path built from
                ' the startup folder.
                Dim objDirInfo As IO.DirectoryInfo = IO.Directory.CreateDirectory(strLogDirPath)

            End If

            ' Get log file path
            Dim logpath As String = IO.Path.Combine(strLogDirPath, strEventType & _
                                                EmbeddedStringReader.ReadString(3093) & System.DateTime.Today.ToString(EmbeddedStringReader.ReadString(3100)) & _
                                                EmbeddedStringReader.ReadString(3121))

            ' Open the log file for write access...
            Using objStreamWriter As IO.StreamWriter = New IO.StreamWriter(logpath, EmbeddedResourceReader.ReadInt32(836) <> 0, System.Text.Encoding.UTF8)
                ' The append flag comes from a stored value. The Using block opens the file,
                ' writes one UTF-8 line and closes it again for every event.
                objStreamWriter.WriteLine(strEvent)
            End Using

        Catch ex As Exception
            ' Unlike the other handlers, this one puts ex.ToString into the message text instead
            ' of passing the exception object.
            g_Logger.Log(CType(EmbeddedResourceReader.ReadInt32(840), LogLevel), EmbeddedStringReader.ReadString(3130) & ex.ToString)

        End Try

    End Sub

#End Region

End Class
End Namespace
