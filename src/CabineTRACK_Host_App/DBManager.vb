Option Explicit On
Option Strict On
Imports RenleTro
Imports RenleTro.CabineTRACK.Lordezo
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.Config
Namespace CabineTRACK_Host_App
Public Class DBManager
   Inherits RenleTro.Data.SqlConnectionManager
   Private connectedAtLastCheck As Boolean = True
   ''' <summary>
   ''' Resolved against the application's install directory, so a relative DBLogPath setting lands
   ''' beside the executable, while a rooted setting is used unchanged because Path.Combine returns
   ''' a rooted second argument as is.
   ''' </summary>
   Private ReadOnly logPath As String = IO.Path.GetFullPath(IO.Path.Combine(My.Application.Info.DirectoryPath, My.Settings.DBLogPath))
   ''' <summary>
   ''' Built once when the type is first used; the constructor is Protected, so outside code obtains
   ''' this instance through GetInstance.
   ''' </summary>
   Private Shared singleton As DBManager = New DBManager()
   Protected Sub New()
   MyBase.New() 
End Sub
   'Return the singleton DB manager for this application
   Public Shared Function GetInstance() As DBManager
      Return singleton
	End Function
   'Retreive the list of recognized stations from the database
   <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
   Public Function GetStationList() As List(Of StationConfig)
      ' An empty list is returned rather than Nothing when the database is unreachable or the
      ' query fails, so callers can always iterate the result.
      Dim stList As List(Of StationConfig) = New List(Of StationConfig)
      If (CheckConnection() = False) Then Return stList
      Try
         ' If ExecuteReader throws, dr is never assigned and control goes straight to the outer
         ' Catch, skipping the inner Finally that closes the reader.
         Dim dr As SqlClient.SqlDataReader = ExecuteReader(My.Resources.SelectStationsCommand)
         Try
            Do While (dr.Read())
               Dim st As New StationConfig()
               ' Each row has its own Try, so a row that fails to map is logged and skipped while
               ' the remaining rows are still read.
               Try
                  st.Name = SafeCast.GetStr(dr("stname"), "UNKNOWN", False)
                  st.Description = SafeCast.GetStr(dr("description"), "", False)
                  ' A missing dbcode falls back to the text "0" before SetDBCode parses or stores
                  ' it, and a missing alias stays Nothing.
                  st.SetDBCode(SafeCast.GetStr(dr("dbcode"), "0", False))
                  st.StationAlias = SafeCast.GetStr(dr("alias"), Nothing, False)
                  stList.Add(st)
               Catch ex As Exception
                  Logger.Log(Logger.LogLevel.Low, My.Resources.Msg_ErrorSavingToDatabase, ex)
               End Try
            Loop
         Catch ex As Exception
            Logger.Log(Logger.LogLevel.Low, My.Resources.Msg_ErrorSavingToDatabase, ex)
         Finally
            ' Closes the reader even when a Read call throws part way through, so the connection
            ' can serve the next command.
            dr.Close()
         End Try

      Catch ex As Exception
         Logger.Log(Logger.LogLevel.Low, My.Resources.Msg_ErrorSavingToDatabase, ex)
      End Try
      Return stList
	End Function
   'Add a new log event 
   <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
   Public Function LogEvent(ByVal Timestamp As DateTime, ByVal Level As String, ByVal Message As String) As Boolean
      If CheckConnection() = False Then Return False


      Try
         ' The message has each single quote doubled, the SQL escape for a quote inside a string
         ' literal, before it is placed in the LogCommands template.
         Dim sql As String = String.Format(My.Resources.LogCommands, SafeCast.GetDateSql(Timestamp, , True), SafeCast.GetStr(Level, 0, True), SafeCast.GetStr(Message.Replace("'", "''"), 0, False))
         ' Success means exactly one affected row; zero rows, or several, yields False just like a
         ' connection failure or an exception.
         Return (ExecuteNonQuery(sql) = 1)
      Catch ex As Exception
         Logger.Log(Logger.LogLevel.Low, My.Resources.Msg_ErrorSavingToDatabase, ex)
      End Try
      Return False
	End Function
   'Update information about a station that already exists in the database
   <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
   Public Function UpdateStation(ByVal StnInfo As StationConfig) As Boolean

      If CheckConnection() = False Then Return False

      Try
         ' The four station fields fill the UpdateStationCommands template in the same order that
         ' InsertStationCommand uses in db_InsertStation.
         Dim sql As String = String.Format(My.Resources.UpdateStationCommands, _
                                           SafeCast.GetStr(StnInfo.Name, 0, True), _
                                           SafeCast.GetStr(StnInfo.Description, 0, True), _
                                           SafeCast.GetStr(StnInfo.GetDBCode(), 0, True), _
                                           SafeCast.GetStr(StnInfo.StationAlias, 0, True))
         Return (ExecuteNonQuery(sql) = 1)
      Catch ex As Exception
         Logger.Log(Logger.LogLevel.Low, My.Resources.Msg_ErrorSavingToDatabase, ex)
      End Try
      Return False
	End Function
   'Add a new station to the database
   <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
   Public Function AddStation(ByVal StnInfo As StationConfig, ByVal SeqNum As Integer) As Boolean
      If CheckConnection() = False Then Return False
      ' The insert is delegated to db_InsertStation, which sits in the region for table-structure
      ' changes, so AddStation only adds the connection check.
      If (db_InsertStation(StnInfo) = False) Then Return False
      Return True
	End Function
   'Delete a station from the database
   <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
   Public Function DeleteStation(ByVal Name As String) As Boolean

      If CheckConnection() = False Then Return False

      Try
			' Failures here are logged with the deleting-station message rather than the generic
			' saving message used by the other methods.
			Dim sql As String = String.Format(My.Resources.DeleteStationCommands, SafeCast.GetStr(Name, 0, True))
         Return (ExecuteNonQuery(sql) = 1)
		Catch ex As Exception
         Logger.Log(Logger.LogLevel.Low, My.Resources.Msg_ErrorDeletingStationFromIGS, ex)
		End Try
      Return False
	End Function
   'Insert a tag observation into the database
   <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
   Public Function InsertTagObservation(ByVal TagObs As TagObservation) As Boolean
      Dim Success As Boolean = False
      Dim sql As String = Nothing
      Try
         ' The values are converted to SQL literal text in groups (timestamp and tag, appliance
         ' interface, station, annotations) and then joined with commas into one VALUES-style
         ' list.
         Dim out As String() = {SafeCast.GetDateSql(TagObs.Timestamp), _
                                  SafeCast.GetStr(TagObs.TagId, 0, True) _
                                  }
         'Cat appliance interface information
         Dim applianceCat As String()
         If Not TagObs.ApplianceId Is Nothing Then
            ' CUShort throws an OverflowException for negative or oversized identifiers or ports;
            ' the Catch below then logs it and sql stays Nothing.
            applianceCat = New String() {SafeCast.GetShortSql(CUShort(TagObs.ApplianceId.AppId)), _
                                    SafeCast.GetShortSql(CUShort(TagObs.ApplianceId.SubAppId)), _
                                    SafeCast.GetStr(TagObs.ApplianceId.AppName, 0, True), _
                                    SafeCast.GetShortSql(CUShort(TagObs.ApplianceId.AntennaPort)), _
                                    SafeCast.GetShortSql(TagObs.ApplianceId.RSSI), _
                                    SafeCast.GetShortSql(TagObs.ApplianceId.ReadCount), _
                                    SafeCast.GetShortSql(TagObs.ApplianceId.Phase), _
                                    SafeCast.GetDateSql((TagObs.ApplianceId.FirstReadTime)), _
                                    SafeCast.GetShortSql(TagObs.ApplianceId.FreqChan), _
                                    SafeCast.GetShortSql(TagObs.ApplianceId.Session), _
                                    SafeCast.GetHexSql(TagObs.ApplianceId.PC) _
                                 }
         Else
            'If interface information is missing completely, add some NULLs
            ReDim applianceCat(10)
            For i = 0 To applianceCat.Length - 1
               applianceCat(i) = "NULL"
            Next
         End If
         'Cat station information
         Dim stout As String() = {SafeCast.GetStr(TagObs.StationName, 0, True), _
                                  SafeCast.GetShortSql(TagObs.ReaderId), _
                                  SafeCast.GetShortSql(TagObs.Antenna), _
                                  SafeCast.GetShortSql(TagObs.Direction, True) _
                                  }
         'Cat primary tag attributes and other annotations
         Dim annout As String() = {SafeCast.GetStr(TagObs.GroupId, 0, True), _
                                  SafeCast.GetStr(TagObs.Location, 0, True), _
                                  SafeCast.GetStr(TagObs.UserId, 0, True), _
                                  SafeCast.GetStr(TagObs.LocationCode, 0, True), _
                                  SafeCast.GetStr(TagObs.DefectCode, 0, True), _
                                  SafeCast.GetStr(TagObs.Comment, 0, True), _
                                  SafeCast.GetOYNSql(TagObs.ProviderBasedScrap), _
                                  SafeCast.GetStr(TagObs.Code3, 0, True), _
                                  SafeCast.GetStr(TagObs.Code4, 0, True) _
                                 }
         Dim fullOut As String()
         ReDim fullOut(12)
         ' The four groups are appended in a fixed order that must match the column order expected
         ' by the InsertTagObsCommand template.
         RenleTro.Utility.ArrayEx.Append(out, fullOut)
         RenleTro.Utility.ArrayEx.Append(applianceCat, fullOut)
         RenleTro.Utility.ArrayEx.Append(stout, fullOut)
         RenleTro.Utility.ArrayEx.Append(annout, fullOut)
         sql = String.Format(My.Resources.InsertTagObsCommand, _
                                              String.Join(",", fullOut))

         ' The connection is checked only after the SQL text is built, so that when the database
         ' is down the prepared statement still exists to be written to the transaction log.
         If CheckConnection() Then
            Success = (ExecuteNonQuery(sql) = 1)
         End If
      Catch ex As Exception
         Logger.Log(Logger.LogLevel.Low, My.Resources.Msg_ErrorProcessingTagObservation, ex)
      End Try
      If Not Success Then
         ' When building the SQL failed, a line starting with the SQL comment marker is written
         ' instead, holding the observation's ToString text so the record is not lost.
         If sql Is Nothing Then sql = "-- Unknown command, maybe exception ocurred in process. (" & TagObs.ToString() & ")"
         ' Every unsuccessful insert, whether from no connection, an exception or an affected-row
         ' count other than 1, is appended to the hourly tagobservations file.
         WriteLogTransaction(sql)
      End If
      Return Success
	End Function
#Region " DB Methods to deal with changes in table structure "
   ''' <summary>
   ''' Returns True only when the insert reports exactly one affected row; exceptions are logged and
   ''' turned into False.
   ''' </summary>
   Private Function db_InsertStation(ByVal st As StationConfig) As Boolean
      Try
         Dim sql As String = String.Format(My.Resources.InsertStationCommand, _
                              SafeCast.GetStr(st.Name, 0, True), _
                              SafeCast.GetStr(st.Description, 0, True), _
                              SafeCast.GetStr(st.GetDBCode(), 0, True), _
                              SafeCast.GetStr(st.StationAlias, 0, True))
			Return (ExecuteNonQuery(sql) = 1)
		Catch ex As Exception
			Logger.Log(Logger.LogLevel.Low, My.Resources.Msg_ErrorSavingToDatabase, ex)
		End Try
		Return False
	End Function
#End Region
   'Try to connect to the database
   Private Function CheckConnection() As Boolean
      ' Connect is called on the shared instance on every check, so each public database method
      ' first reconnects if needed.
      If Not singleton.Connect() Then
         ' Because the flag starts as True, the first failure is logged, and after that only a
         ' change from connected to disconnected is logged, so a long outage writes one message
         ' instead of one per call.
         If connectedAtLastCheck Then
            Logger.Log(Logger.LogLevel.None, My.Resources.Msg_NoConnectionToDatabase)
         End If
         connectedAtLastCheck = False
      Else
         connectedAtLastCheck = True
      End If
      Return connectedAtLastCheck

   End Function
#Region " Methods for dealing with transaction logging "

   'Methods to deal with transaction logging
   Private Sub WriteLogTransaction(ByVal obs As TagObservation)
      ' Records the observation's text form rather than SQL, using the same hourly tagobservations
      ' file.
      WriteLogTransaction("tagobservations", obs.ToString())
   End Sub

   Private Sub WriteLogTransaction(ByVal sql As String)
      WriteLogTransaction("tagobservations", sql)
   End Sub

   ''' <summary>
   ''' Uses a separate tagobservations_history file prefix, with the same hourly naming and append
   ''' behaviour.
   ''' </summary>
   Private Sub WriteLogTransactionHistory(ByVal sql As String)
      WriteLogTransaction("tagobservations_history", sql)
   End Sub

   Private Sub WriteLogTransaction(ByVal filename As String, ByVal sql As String)
      Try
         ' Creates the log directory when it is missing, so the first failed insert after
         ' installation can still be recorded.
         If Not IO.Directory.Exists(logPath) Then IO.Directory.CreateDirectory(logPath)
         ' The "yyyyMMddHH" stamp gives one file per clock hour, and the True argument appends, so
         ' all failures within the same hour accumulate in a single UTF-8 .sql file.
         Dim writer As IO.StreamWriter = New IO.StreamWriter(IO.Path.Combine(logPath, filename & "_" & Date.Now.ToString("yyyyMMddHH") & ".sql"), True, Text.Encoding.UTF8)

         Try
            writer.WriteLine(sql)
         Finally
            ' Closing in Finally flushes the line and releases the file even if WriteLine throws.
            If Not writer Is Nothing Then writer.Close()
         End Try
      Catch ex As Exception
         ' Errors are logged at High level and not rethrown, so a failing transaction log never
         ' propagates to InsertTagObservation's caller.
         Logger.Log(Logger.LogLevel.High, "Error saving to transaction log: " & ex.Message)
      End Try
   End Sub

#End Region
End Class
End Namespace
