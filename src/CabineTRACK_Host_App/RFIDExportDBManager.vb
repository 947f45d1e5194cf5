' Writes RFID export records to the database through one shared instance and falls back to files
' when that fails. InsertRFIDExportRecord stamps the send time and may write a trace file. It then
' formats sixteen values into an INSERT and runs it only while database access is enabled. When
' the insert does not report exactly one row, the statement, or the record text if no statement
' was built, goes to an RFIDexport file. isDBEnabled keeps dbInsertEnabled so the switch to
' disabled is logged once. All files go to an RFIDExport folder beside the application.
Option Strict On
Option Explicit On

Imports RenleTro, RenleTro.Data
Imports System.IO
Imports System.Runtime.CompilerServices
Imports RenleTro.Logger
Imports RenleTro.Xml

Namespace CabineTRACK_Host_App
Public Class RFIDExportDBManager
    Inherits SqlConnectionManager

    ''' <summary>
    ''' dbInsertEnabled starts True so that the first disabled check logs the transition.
    ''' </summary>
    Protected Sub New()
        dbInsertEnabled = True
        ' The folder path is made absolute once; WriteRFIDExportToFile creates the folder on
        ' demand.
        RFIDExportLogPath = Path.GetFullPath(Path.Combine(My.Application.Info.DirectoryPath, "RFIDExport"))
    End Sub

    ''' <summary>
    ''' The constructor is protected, so callers reach the single shared instance only through here.
    ''' </summary>
    Public Shared Function GetInstance() As RFIDExportDBManager
        Return DBManagerInstance
    End Function

#Region "RFID Export"
    ''' <summary>
    ''' Synchronized runs one insert at a time. This also orders the file writes and the
    ''' dbInsertEnabled updates.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function InsertRFIDExportRecord(ByVal RFIDExport As RFIDExportRecord) As Boolean
        ' A null record returns False without touching the database or writing any file.
        If (RFIDExport Is Nothing) Then Return False

        ' update export time
        RFIDExport.SentDate = DateTime.Now

        ' Trace output is written whatever the database result, but only while the current time is
        ' before RFIDExportBackupLogStopTime.
        If Date.Compare(DateTime.Now, App.Configuration.RFIDExportBackupLogStopTime) < 0 Then
            WriteRFIDExportToTraceFile(RFIDExport)
        End If

        ' First try adding the record to the database
        Dim DBOK As Boolean = False
        Dim Query As String = Nothing

        Try
            Dim ValuesClause() As String
            ' ReDim(15) gives sixteen elements, indices 0 to 15, one per column in
            ' InsertRFIDExportStatement.
            ReDim ValuesClause(15)
            ValuesClause(0) = ConvertInteger(RFIDExport.MfrCode)
            ValuesClause(1) = ConvertInteger(RFIDExport.PlantCode)
            ValuesClause(2) = ConvertInteger(RFIDExport.StationId)
            ValuesClause(3) = ConvertDate(RFIDExport.ShiftDate, "yyyy-MM-dd HH:mm:ss", True)
            ValuesClause(4) = ConvertInteger(RFIDExport.Shift)
            ValuesClause(5) = ConvertInteger(RFIDExport.SerialNumber)
            ValuesClause(6) = ConvertDate(RFIDExport.TimeStamp, "yyyy-MM-dd HH:mm:ss", True)
            ValuesClause(7) = ConvertString(RFIDExport.RecordType, 1, True)
            ValuesClause(8) = ConvertString(RFIDExport.ReadLocation, 1, True)
            ValuesClause(9) = ConvertString(RFIDExport.ItemNumber, 1, True)
            ValuesClause(10) = ConvertString(RFIDExport.GroupId, 1, True)
            ' Code1 and Code2 are the record's LocationCode and DefectCode, read through its
            ' properties.
            ValuesClause(11) = ConvertString(RFIDExport.Code1, 1, True)
            ValuesClause(12) = ConvertString(RFIDExport.Code2, 1, True)
            ValuesClause(13) = ConvertBoolean(RFIDExport.Flag1)
            ValuesClause(14) = ConvertString(RFIDExport.UserId, 1, True)
            ValuesClause(15) = ConvertDate(RFIDExport.SentDate, "yyyy-MM-dd HH:mm:ss", True)
            Dim ValueList As String = String.Join(",", ValuesClause)

            ' The sixteen comma-joined values fill the single {0} placeholder inside VALUES ( ).
            Query = String.Format(InsertRFIDExportStatement, ValueList)

            ' do not try to access database if it is not enabled
            If isDBEnabled() Then
                ' Success means exactly one affected row; 0 or more than 1 is treated as failure
                ' and falls through to the file.
                DBOK = (ExecuteNonQuery(Query) = 1)
            End If
        Catch Ex As Exception
            Log(LogLevel.Error, "InsertRFIDExportRecord: {0}", Ex)
        End Try

        ' The fallback covers a disabled database, an exception, and a wrong row count alike.
        If Not DBOK Then
            If Query Is Nothing Then
                Query = "/* " & RFIDExport.ToString() & " */"
            End If
            WriteRFIDExportToLogFile(Query)
        End If

        Return DBOK
    End Function

    Private Function isDBEnabled() As Boolean
        ' Logs only on the change from enabled to disabled; repeated disabled calls stay silent,
        ' and re-enabling is not logged.
        If Not DBManagerInstance.IsEnabled Then
            If (dbInsertEnabled) Then
                Log(LogLevel.Info, "DB access disabled")
            End If
            dbInsertEnabled = False
        Else
            dbInsertEnabled = True
        End If
        Return dbInsertEnabled
    End Function

    Private Sub WriteRFIDExportToTraceFile(ByVal RFIDExport As RFIDExportRecord)
        WriteRFIDExportToFile("RFIDtrace", RFIDExport.ToString())
    End Sub

    Private Sub WriteRFIDExportToLogFile(ByVal RFIDExportString As String)
        WriteRFIDExportToFile("RFIDexport", RFIDExportString)
    End Sub

    Private Sub WriteRFIDExportToFile(ByVal FilePrefix As String, ByVal RFIDExportString As String)
        Try
            If Not Directory.Exists(RFIDExportLogPath) Then Directory.CreateDirectory(RFIDExportLogPath)
            ' The name carries a yyyyMMddHHmmss stamp, so writes within the same second append to
            ' one file and later seconds start a new one.
            Dim filepath As String = Path.Combine(RFIDExportLogPath, FilePrefix & "_" & Date.Now.ToString("yyyyMMddHHmmss") & ".xml")
            Using writer As StreamWriter = New StreamWriter(filepath, True, System.Text.Encoding.UTF8)
                writer.WriteLine(RFIDExportString)
            End Using
        Catch ex As Exception
            ' A failed file write is only logged at Debug level and does not affect the value
            ' InsertRFIDExportRecord returns.
            Log(LogLevel.Debug, "WriteRFIDExportToFile: Exception: " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Private valuables"
    ''' <summary>The export insert; {0} takes the 16 values in the order that InsertRFIDExportRecord builds them.</summary>
    Private Const InsertRFIDExportStatement As String = "INSERT INTO RFIDExport (MfrCode, PlantCode, StationId, ShiftDate, Shift, SerialNumber, TimeStamp, RecordType, ReadLocation, ItemNumber, GroupId, Code1, Code2, Flag1, UserId, SentDate) VALUES ({0})"
    Private dbInsertEnabled As Boolean
    Private ReadOnly RFIDExportLogPath As String
    ''' <summary>
    ''' The single instance is created when the class is first initialized.
    ''' </summary>
    Private Shared DBManagerInstance As RFIDExportDBManager = New RFIDExportDBManager()
#End Region
End Class
End Namespace
