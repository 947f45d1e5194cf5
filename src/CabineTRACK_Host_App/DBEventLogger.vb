Imports RenleTro
Imports RenleTro.Logger

Namespace CabineTRACK_Host_App
''' <summary>
''' Writes log messages as rows through DBManager. A message is skipped when the database is
''' unavailable or a write is already in progress.
''' </summary>
Public Class DBEventLogger
    Inherits Logger

    ''' <summary>
    ''' Taken with TryEnter, so a message arriving while another thread is inserting is dropped with
    ''' False instead of waiting.
    ''' </summary>
    Private mInsertLock As New Object
    ''' <summary>
    ''' Monitor is re-entrant, so this counter stops a log call made during GenerateLogEntry on the
    ''' same thread from recursing.
    ''' </summary>
    Private mInserting As Integer = 0


    Public Sub New()
        MyBase.New(LogLevel.Minimal)
    End Sub

    Public Sub New(ByVal AltLogger As Logger)
        MyBase.New(AltLogger)
    End Sub
    Public Sub New(ByVal LogLevel As LogLevel)
        MyBase.New(LogLevel)
    End Sub

    Public Sub New(ByVal LogLevel As LogLevel, ByVal AltLogger As Logger)
        MyBase.New(LogLevel, AltLogger)
    End Sub

    Protected Overrides Function LogMessage(ByVal Timestamp As Date, ByVal Level As LogLevel, ByVal Fmt As String, ByVal ParamArray Params() As Object) As Boolean
        Dim ReturnCode As Boolean = False

        ' If we're not already in the process of logging, insert an entry into the database
        If System.Threading.Monitor.TryEnter(mInsertLock) Then
            ' Check to see if we are already in the process of logging
            If mInserting = 0 Then

                ' Nope, update our flag
                mInserting += 1

                ' Attempt to get a reference to the database manager
                Try
                    ' Failures are swallowed so logging never throws. The message is not stored
                    ' and False is returned.
                    Dim DBMan As DBManager = DBManager.GetInstance
                    If DBMan IsNot Nothing Then
                        If DBMan.IsConnected Then
                            ' Ok, see if there's a valid logger entry
                            If DBMan.LogEvent(Timestamp, Level.ToString, String.Format(Fmt, Params)) Then ReturnCode = True
                        End If
                    End If

                Catch ex As Exception

                End Try

                ' decrement our flag
                mInserting -= 1
            End If


            ' We're no longer logging
            System.Threading.Monitor.Exit(mInsertLock)
        End If

        ' Return our return code
        Return ReturnCode
    End Function

End Class
End Namespace
