' Stand-in for the maker's class library (logging part), which can't be had: called members only.

Namespace RenleTro

    ''' <summary>
    ''' A log listener. Messages go to the registered listeners through the Shared members; a
    ''' listener handles the messages at or above its level and hands the others, and those it
    ''' could not handle, to its alternate listener.
    ''' </summary>
    Public Class Logger

        ''' <summary>Ordered from the least to the most important.</summary>
        Public Enum LogLevel
            Debug
            Low
            Info
            Normal
            Warning
            [Error]
            High
            Minimal
            None
        End Enum

        Private Shared ReadOnly mListeners As New List(Of Logger)

        Private ReadOnly mLevel As LogLevel
        Private ReadOnly mAltLogger As Logger

        Public Sub New()
            Me.New(LogLevel.Info, Nothing)
        End Sub

        Public Sub New(ByVal AltLogger As Logger)
            Me.New(LogLevel.Info, AltLogger)
        End Sub

        Public Sub New(ByVal Level As LogLevel)
            Me.New(Level, Nothing)
        End Sub

        Public Sub New(ByVal Level As LogLevel, ByVal AltLogger As Logger)
            mLevel = Level
            mAltLogger = AltLogger
        End Sub

        Public Shared Sub AddListener(ByVal Listener As Logger)
            SyncLock mListeners
                mListeners.Add(Listener)
            End SyncLock
        End Sub

        Public Shared Sub RemoveListener(ByVal Listener As Logger)
            SyncLock mListeners
                mListeners.Remove(Listener)
            End SyncLock
        End Sub

        ''' <summary>Writes a separator line.</summary>
        Public Shared Sub Log()
            Log(LogLevel.Info, New String("-"c, 60))
        End Sub

        Public Shared Sub Log(ByVal Level As LogLevel, ByVal Fmt As String, ByVal ParamArray Params() As Object)
            Dim listeners As Logger()
            SyncLock mListeners
                listeners = mListeners.ToArray()
            End SyncLock
            Dim timestamp As DateTime = DateTime.Now
            For Each listener As Logger In listeners
                listener.Write(timestamp, Level, Fmt, Params)
            Next
        End Sub

        Public Shared Sub Add(ByVal Message As String)
            Log(LogLevel.Info, Message)
        End Sub

        Public Shared Sub Add(ByVal Level As LogLevel, ByVal Fmt As String, ByVal ParamArray Params() As Object)
            Log(Level, Fmt, Params)
        End Sub

        ''' <summary>Formats like String.Format, but leaves a text with no arguments as it is.</summary>
        Public Shared Function Format(ByVal Fmt As String, ByVal Params() As Object) As String
            If Params Is Nothing OrElse Params.Length = 0 Then Return Fmt
            Try
                Return String.Format(Fmt, Params)
            Catch ex As FormatException
                Return Fmt & " " & String.Join(" ", Params)
            End Try
        End Function

        Public Function Write(ByVal Timestamp As DateTime, ByVal Level As LogLevel, ByVal Fmt As String, ByVal ParamArray Params() As Object) As Boolean
            Dim handled As Boolean = False
            If Level >= mLevel Then
                handled = LogMessage(Timestamp, Level, Fmt, Params)
            End If
            If Not handled AndAlso mAltLogger IsNot Nothing Then
                handled = mAltLogger.Write(Timestamp, Level, Fmt, Params)
            End If
            Return handled
        End Function

        Protected Overridable Function LogMessage(ByVal Timestamp As DateTime, ByVal Level As LogLevel, ByVal Fmt As String, ByVal ParamArray Params() As Object) As Boolean
            Return False
        End Function

    End Class

    ''' <summary>Appends each message as a line to a daily text file.</summary>
    Public Class TextLogListener
        Inherits Logger

        Private ReadOnly mFolder As String

        Public Sub New(ByVal Level As LogLevel)
            Me.New(Level, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs"))
        End Sub

        Public Sub New(ByVal Level As LogLevel, ByVal Folder As String)
            MyBase.New(Level)
            mFolder = Folder
        End Sub

        Public ReadOnly Property FilePath As String
            Get
                Return Path.Combine(mFolder, "Log_" & DateTime.Now.ToString("yyyyMMdd") & ".txt")
            End Get
        End Property

        Protected Overrides Function LogMessage(ByVal Timestamp As DateTime, ByVal Level As LogLevel, ByVal Fmt As String, ByVal ParamArray Params() As Object) As Boolean
            Try
                SyncLock Me
                    Directory.CreateDirectory(mFolder)
                    File.AppendAllText(FilePath, String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} {1,-8} {2}{3}", Timestamp, Level, Format(Fmt, Params), Environment.NewLine))
                End SyncLock
                Return True
            Catch ex As IOException
                Return False
            End Try
        End Function

    End Class

End Namespace
