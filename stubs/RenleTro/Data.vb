' Stand-in for the maker's class library (data part), which can't be had: called members only.

Imports System.Data.SqlClient
Imports System.Globalization

Namespace RenleTro.Data

    ''' <summary>
    ''' Keeps one SqlClient connection open for a manager and runs its SQL text on it. A failed
    ''' command closes the connection, so IsConnected tells whether the server is still there.
    ''' </summary>
    Public Class SqlConnectionManager
        Implements IDisposable

        Private ReadOnly mLock As New Object
        Private mConnectionString As String
        Private mConnection As SqlConnection
        Private mHostName As String

        Public Sub New()
        End Sub

        Public Property ConnectionString As String
            Get
                Return mConnectionString
            End Get
            Set(ByVal value As String)
                SyncLock mLock
                    If value <> mConnectionString Then CloseConnection()
                    mConnectionString = value
                End SyncLock
            End Set
        End Property

        ''' <summary>The host name given to RegisterHost, sent to the server as the workstation id.</summary>
        Public ReadOnly Property HostName As String
            Get
                Return mHostName
            End Get
        End Property

        Public ReadOnly Property IsConnected As Boolean
            Get
                SyncLock mLock
                    Return mConnection IsNot Nothing AndAlso mConnection.State = ConnectionState.Open
                End SyncLock
            End Get
        End Property

        ''' <summary>True when the database can be reached: connects when not connected.</summary>
        Public ReadOnly Property IsEnabled As Boolean
            Get
                Return Connect()
            End Get
        End Property

        Public Function Connect(ByVal ConnectionString As String) As Boolean
            Me.ConnectionString = ConnectionString
            Return Connect()
        End Function

        ''' <summary>Opens the connection when it is not open; True when it is open.</summary>
        Public Function Connect() As Boolean
            SyncLock mLock
                If IsConnected Then Return True
                CloseConnection()
                If String.IsNullOrEmpty(mConnectionString) Then Return False
                Try
                    Dim builder As New SqlConnectionStringBuilder(mConnectionString)
                    If Not String.IsNullOrEmpty(mHostName) Then builder.WorkstationID = mHostName
                    Dim connection As New SqlConnection(builder.ConnectionString)
                    connection.Open()
                    mConnection = connection
                    Return True
                Catch ex As Exception
                    Logger.Log(Logger.LogLevel.Debug, "SqlConnectionManager.Connect: {0}", ex.Message)
                    Return False
                End Try
            End SyncLock
        End Function

        ''' <summary>Connects when needed and runs a trivial query; True when the server answers.</summary>
        Public Function TestConnection() As Boolean
            SyncLock mLock
                If Not Connect() Then Return False
                Try
                    Using command As New SqlCommand("SELECT 1", mConnection)
                        command.ExecuteScalar()
                    End Using
                    Return True
                Catch ex As Exception
                    CloseConnection()
                    Return False
                End Try
            End SyncLock
        End Function

        ''' <summary>One connection attempt, logged with the caller's audit text.</summary>
        Public Function TryConnection(ByVal AuditFlag As String) As Boolean
            Dim connected As Boolean = Connect()
            Logger.Log(Logger.LogLevel.Debug, "SqlConnectionManager.TryConnection({0}): {1}", AuditFlag, connected)
            Return connected
        End Function

        ''' <summary>Names this host to the server (as the workstation id) from the next connection on.</summary>
        Public Sub RegisterHost(ByVal HostName As String, ByVal InstanceId As Integer)
            SyncLock mLock
                mHostName = If(InstanceId = 0, HostName, HostName & "#" & InstanceId.ToString(CultureInfo.InvariantCulture))
            End SyncLock
        End Sub

        Public Function ExecuteReader(ByVal Sql As String) As SqlDataReader
            Return Execute(Sql, Function(command) command.ExecuteReader())
        End Function

        Public Function ExecuteNonQuery(ByVal Sql As String) As Integer
            Return Execute(Sql, Function(command) command.ExecuteNonQuery())
        End Function

        Private Function Execute(Of T)(ByVal Sql As String, ByVal Run As Func(Of SqlCommand, T)) As T
            SyncLock mLock
                Try
                    Using command As SqlCommand = CreateCommand(Sql)
                        Return Run(command)
                    End Using
                Catch ex As Exception
                    OnCommandFailed(ex)
                    Throw
                End Try
            End SyncLock
        End Function

        Private Function CreateCommand(ByVal Sql As String) As SqlCommand
            If Not Connect() Then Throw New InvalidOperationException("No connection to the database.")
            Return New SqlCommand(Sql, mConnection)
        End Function

        ''' <summary>A SQL error leaves the connection usable; anything else means it is lost.</summary>
        Private Sub OnCommandFailed(ByVal ex As Exception)
            Dim sqlEx As SqlException = TryCast(ex, SqlException)
            If sqlEx Is Nothing OrElse sqlEx.Class >= 20 OrElse mConnection Is Nothing OrElse mConnection.State <> ConnectionState.Open Then
                CloseConnection()
            End If
        End Sub

        Private Sub CloseConnection()
            If mConnection IsNot Nothing Then
                Try
                    mConnection.Dispose()
                Catch ex As Exception
                End Try
                mConnection = Nothing
            End If
        End Sub

#Region "Value formatters for SQL text"
        Protected Shared Function ConvertInteger(ByVal Value As Long) As String
            Return Value.ToString(CultureInfo.InvariantCulture)
        End Function

        Protected Shared Function ConvertBoolean(ByVal Value As Boolean) As String
            Return If(Value, "1", "0")
        End Function

        ''' <summary>NULL for an unset date.</summary>
        Protected Shared Function ConvertDate(ByVal Value As DateTime, ByVal Format As String, ByVal Quote As Boolean) As String
            If Value = DateTime.MinValue Then Return "NULL"
            Return SafeCast.QuoteSql(Value.ToString(Format, CultureInfo.InvariantCulture), Quote)
        End Function

        ''' <summary>NULL for a text shorter than MinLength (Nothing included).</summary>
        Protected Shared Function ConvertString(ByVal Value As String, ByVal MinLength As Integer, ByVal Quote As Boolean) As String
            If Value Is Nothing OrElse Value.Length < MinLength Then Return "NULL"
            Return SafeCast.QuoteSql(Value, Quote)
        End Function
#End Region

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock mLock
                CloseConnection()
            End SyncLock
        End Sub

    End Class

End Namespace

Namespace RenleTro

    ''' <summary>Conversions from database values, and from values to SQL literals.</summary>
    Public NotInheritable Class SafeCast

        ''' <summary>
        ''' The value as text, or Default for Nothing and DBNull. With Quote, the text becomes a
        ''' SQL string literal, and a missing value becomes NULL.
        ''' </summary>
        Public Shared Function GetStr(ByVal Value As Object, ByVal [Default] As Object, ByVal Quote As Boolean) As String
            If Value Is Nothing OrElse TypeOf Value Is DBNull Then
                If Quote Then Return "NULL"
                Return If([Default] Is Nothing, Nothing, Convert.ToString([Default], CultureInfo.InvariantCulture))
            End If
            Return QuoteSql(Convert.ToString(Value, CultureInfo.InvariantCulture), Quote)
        End Function

        Public Shared Function GetDateSql(ByVal Value As DateTime, Optional ByVal Format As String = "yyyy-MM-dd HH:mm:ss.fff", Optional ByVal Quote As Boolean = True) As String
            If Value = DateTime.MinValue Then Return "NULL"
            Return QuoteSql(Value.ToString(Format, CultureInfo.InvariantCulture), Quote)
        End Function

        ''' <summary>The number as SQL; with ZeroAsNull, 0 becomes NULL.</summary>
        Public Shared Function GetShortSql(ByVal Value As Long, Optional ByVal ZeroAsNull As Boolean = False) As String
            If ZeroAsNull AndAlso Value = 0 Then Return "NULL"
            Return Value.ToString(CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The number as a quoted hexadecimal text, four digits at least.</summary>
        Public Shared Function GetHexSql(ByVal Value As Long) As String
            Return QuoteSql(Value.ToString("X4", CultureInfo.InvariantCulture), True)
        End Function

        ''' <summary>'Y' or 'N'.</summary>
        Public Shared Function GetOYNSql(ByVal Value As Boolean) As String
            Return If(Value, "'Y'", "'N'")
        End Function

        Public Shared Function QuoteSql(ByVal Text As String, ByVal Quote As Boolean) As String
            If Not Quote Then Return Text
            Return "'" & Text.Replace("'", "''") & "'"
        End Function

    End Class

End Namespace

Namespace RenleTro.Utility

    Public NotInheritable Class ArrayEx

        ''' <summary>
        ''' Puts the items of Source after the last item set in Target: into its empty (Nothing)
        ''' slots first, then into new slots as it grows.
        ''' </summary>
        Public Shared Sub Append(Of T)(ByVal Source As T(), ByRef Target As T())
            If Source Is Nothing Then Return
            If Target Is Nothing Then Target = New T() {}
            Dim used As Integer = Target.Length
            While used > 0 AndAlso Target(used - 1) Is Nothing
                used -= 1
            End While
            If used + Source.Length > Target.Length Then Array.Resize(Target, used + Source.Length)
            Array.Copy(Source, 0, Target, used, Source.Length)
        End Sub

    End Class

End Namespace
