' Saves RFID export records to the database through a single shared instance, and appends them to
' a file in an export folder under the application directory. InsertRFIDExportRecord stamps the
' record, formats an insert statement from a resource template, and runs it only when
' IsDBConnected finds the inherited SQL object present. Any failure sends the statement, or a
' contingency message when no statement was built, to the same file through LogToFile. Calls to
' the insert are synchronized on the instance, so concurrent inserts run one at a time and also
' share the connection-state flag and the export file.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports RenleTro.CabineTRACK.Lordezo
Imports RenleTro.CabineTRACK.Lordezo.Data
Imports RenleTro.Logger
Imports RenleTro.Data
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.RFID.EPCglobal

Namespace CabineTRACK_Host_App
Public Class RFIDExportDBManager
    Inherits SqlConnectionManager

    ''' <summary>
    ''' Created eagerly when the type is first used; GetInstance always hands back this object.
    ''' </summary>
    Private Shared instance As RFIDExportDBManager = New RFIDExportDBManager()

    ''' <summary>
    ''' Holds the state seen on the previous check, so connection changes are logged once per
    ''' transition instead of on every insert.
    ''' </summary>
    Private bLastDBConnectionStatus As Boolean = False
    Private ReadOnly sRFIDExportFilePath As String

    ''' <summary>
    ''' Inheritable constructor.
    ''' </summary>
    Protected Sub New()
        MyBase.New()

        ' The resource path is taken relative to the application's install folder and fixed for
        ' the instance's lifetime.
        sRFIDExportFilePath = Path.Combine(My.Application.Info.DirectoryPath, My.Resources.RFIDExportCsvFilePath)

    End Sub

    ''' <summary>
    ''' Getter for the singleton
    ''' </summary>
    ''' <returns>The RFIDExportDBManager instance</returns>
    Public Shared Function GetInstance() As RFIDExportDBManager
        Return instance
    End Function

    ''' <summary>
    ''' Standard Save procedure
    ''' </summary>
    ''' <param name="RFIDExport">An RFIDExport object to be saved</param>
    ''' <returns>True if the insert succeeded, otherwise false</returns>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Function InsertRFIDExportRecord(ByVal RFIDExport As RFIDExportRecord) As Boolean

        ' A null record is rejected before anything is stamped or written to file.
        If RFIDExport Is Nothing Then Return False

        'Try to update the sent date with the current date
        RFIDExport.SentDate = Date.Now

        ' Compares the hours elapsed since SentDate with the configured BusinessLogicHours value
        ' to decide whether the record's XML goes to the export file.
        If Date.Now.Subtract(RFIDExport.SentDate).TotalHours < My.Resources.BusinessLogicHours Then
            LogSqlToFile(RFIDExport)
        End If


        Dim result As Boolean = False
        Dim value As String = Nothing

        Try

            ' Slots 0 to 15 fill the positional placeholders {0} to {15} of the insert template in
            ' this order, so reordering them changes which column gets which value.
            Dim strparams() As String = New String(52) {}
            strparams(0) = SQLCommand(RFIDExport.MfrCode)
            strparams(1) = SQLCommand(RFIDExport.PlantCode)
            strparams(2) = SQLCommand(RFIDExport.StationId)
            strparams(3) = SQLCommand(RFIDExport.ShiftDate)
            strparams(4) = SQLCommand(RFIDExport.Shift)
            strparams(5) = SQLCommand(RFIDExport.SerialNumber)
            strparams(6) = SQLCommand(RFIDExport.TimeStamp)
            strparams(7) = SQLLit(RFIDExport.RecordType, 32)
            strparams(8) = SQLLit(RFIDExport.ReadLocation, 128)
            strparams(9) = SQLLit(RFIDExport.ItemNumber, 32)
            strparams(10) = SQLLit(RFIDExport.GroupId, 128)
            strparams(11) = SQLLit(RFIDExport.Code1, 128)
            strparams(12) = SQLLit(RFIDExport.Code2, 128)
            strparams(13) = SQLCommand(RFIDExport.Flag1)
            strparams(14) = SQLLit(RFIDExport.UserId, 128)
            strparams(15) = SQLCommand(RFIDExport.SentDate)

            value = String.Format(My.Resources.InsertRfidExportSuccessStatement, strparams)
            ' When disconnected the statement is never run; result stays False and the formatted
            ' statement is written to file below.
            If IsDBConnected() Then
                ' Only a scalar of exactly 1 counts as success; 0 or any other number falls
                ' through to the file fallback.
                result = ScalarInt(value) = 1
            End If
        Catch ex As Exception
            ' Exceptions are logged and swallowed; if the failure came after formatting, value
            ' already holds the full statement for the fallback.
            Logger.Write(LogLevel.Error, My.Resources.InsertRfidExportErrorMessage, ex)
        End Try

        ' Ensure we log value if something goes wrong, at minimum
        If Not result Then
            If value Is Nothing Then
                ' Formatting the record object uses its ToString, so the contingency line carries
                ' the record's XML.
                value = String.Format(My.Resources.InsertRfidExportContingencyMessage, RFIDExport)
            End If
            LogSqlStatementToFile(value)
        End If

        Return result

    End Function

    ' Do we have a connection to the database
    Private Function IsDBConnected() As Boolean

        ' Is the global object created - file might be missing as well
        If SQL Is Nothing Then

            ' For example, connected last time and SQL now Nothing: one "Lost" message is written,
            ' and later calls stay silent until the connection returns.
            If bLastDBConnectionStatus Then
                Logger.Write(LogLevel.Event, "Lost connection to database.")
            End If
            bLastDBConnectionStatus = False
        Else
            If Not bLastDBConnectionStatus Then
                Logger.Write(LogLevel.Event, "Established connection to database.")
            End If
            bLastDBConnectionStatus = True

        End If

        Return bLastDBConnectionStatus

    End Function

    Private Sub LogSqlToFile(ByVal RFIDExportRecord As RFIDExportRecord)
        LogToFile(My.Resources.SQLExportFilename, RFIDExportRecord.ToString())
    End Sub

    Private Sub LogSqlStatementToFile(ByVal SqlStatement As String)
        LogToFile(My.Resources.SQLExportFilename, SqlStatement)
    End Sub

    Private Sub LogToFile(ByVal statementFileName As String, ByVal SqlStatement As String)

        Try
            If Not Directory.Exists(sRFIDExportFilePath) Then
                Call Directory.CreateDirectory(sRFIDExportFilePath)
            End If

            ' The file name resource is a format string given the current time as {0}, so the
            ' target file can vary with the date.
            Dim Filename As String = Path.Combine(sRFIDExportFilePath, String.Format(statementFileName, Date.Now))
            ' Opens in append mode with UTF-16 encoding and closes after each line, so entries
            ' accumulate across calls.
            Using writer As StreamWriter = New StreamWriter(Filename, True, System.Text.Encoding.Unicode)
                writer.WriteLine(SqlStatement)
            End Using

        Catch ex As Exception
            ' File errors are logged but not rethrown, so the insert's return value never depends
            ' on logging.
            Logger.Write(LogLevel.Error, String.Format(My.Resources.LogSqlStatementLoggerMessage, ex))
        End Try

    End Sub

End Class
End Namespace
