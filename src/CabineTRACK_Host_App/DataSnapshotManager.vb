Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.Logger
Imports RenleTro.Threading

Namespace CabineTRACK_Host_App
''' <summary>
''' Runs on its own thread and copies each listed table from the source database to the destination
''' on a timer or on request. Settings may be changed from other threads under mLockObject.
''' </summary>
Public Class DataSnapshotManager
    Inherits ThreadManager
    '
    ' --[ Class-Wide Declarations ]------------------------------------------'
    ' --[ State Object ]------------------------------------------------------'
    Protected mLockObject As New Object
    ''' <summary>
    ''' Set by PerformDataSnapshotNow. ThreadMain checks it without blocking and also waits on it,
    ''' so a request wakes the idle wait early.
    ''' </summary>
    Protected mForceSnapshotEvent As New System.Threading.ManualResetEvent(False)
    Protected mSrcSqlConnStr As String
    Protected mDstSqlConnStr As String
    Protected mTableNames As List(Of String)
    Protected mNextCopyHostTableTime As Date


    '
    ' --[ Constructor ]------------------------------------------------------'
    ' --[ Public Constructors ]-------------'
    Public Sub New(ByVal SrcSqlConnStr As String, ByVal DstSqlConnStr As String, Optional ByVal InitTableNames As List(Of String) = Nothing)
        MyBase.New()

        ' Setup the SQL Connection strings
        SetSqlConnectionStrings(SrcSqlConnStr, DstSqlConnStr)

        ' Setup the table list
        SetTableNames(InitTableNames)
    End Sub


    '
    ' --[ Public Properties ]-----------------------------------------------'
    ' --[ Name ]-----------------------------'
    Public Overrides ReadOnly Property Name As String
        Get
            Return "Data Snapshot Manager"
        End Get
    End Property

    Public ReadOnly Property NextCopyHostTableTime As Date
        Get
            Return mNextCopyHostTableTime
        End Get
    End Property

    Protected mCopyingTables As Boolean = False
    Public ReadOnly Property CopyingTables As Boolean
        Get
            Return mCopyingTables
        End Get
    End Property


    '
    ' --[ Public Methods ]--------------------------------------------------'
    ' --[ Set/Update SQL Connection Strings ]-----------------------------'
    Public Sub SetSqlConnectionStrings(ByVal SrcSqlConnStr As String, ByVal DstSqlConnStr As String)
        SyncLock mLockObject
            mSrcSqlConnStr = SrcSqlConnStr
            mDstSqlConnStr = DstSqlConnStr
        End SyncLock
    End Sub


    ' --[ Set/Update Table Name List ]-------------------------------------'
    Public Sub SetTableNames(ByVal TableNames As List(Of String))
        ' Make sure we have a valid Table List
        SyncLock mLockObject
            ' A new list is built every time, so a Nothing argument leaves an empty list rather
            ' than Nothing. The constructor always calls here, which lets AddTable use the list
            ' directly.
            mTableNames = New List(Of String)
            If TableNames IsNot Nothing Then
                For Each TableName In TableNames
                    ' Names are upper-cased before the duplicate check, so "Orders" and "ORDERS"
                    ' are stored once.
                    TableName = TableName.ToUpper

                    If Not mTableNames.Contains(TableName) Then
                        mTableNames.Add(TableName)
                    End If
                Next
            End If
        End SyncLock
    End Sub


    ' --[ Add Table Name to List ]-----------------------------------------'
    Public Sub AddTable(ByVal TableName As String)
        ' Blocks while a snapshot runs, because GetTableSnapshots holds this lock for the whole
        ' copy.
        SyncLock mLockObject
            ' Make sure we have a valid Table List
            If Not mTableNames.Contains(TableName) Then
                mTableNames.Add(TableName)
            End If
        End SyncLock
    End Sub


    ' --[ Call this method if you need to force a snapshot immediately ]---'
    Public Sub PerformDataSnapshotNow()
        mForceSnapshotEvent.Set()
    End Sub


    '
    ' --[ Protected Methods ]-----------------------------------------------'
    ' --[ Thread Main ]----------------------------'
    Protected Overrides Sub ThreadMain()
        Log(LogLevel.Normal, "Started - Monitoring Data Snapshot Timer")

        ' Make sure that the next time we copy the host tables is now
        Dim WaitHandles() As System.Threading.WaitHandle = {ThreadStopEvent, _
                                                            mForceSnapshotEvent}

        Dim ThreadStopped As Boolean = False

        ' Setup the next timer setting
        mNextCopyHostTableTime = Date.Now.AddMilliseconds(0)

        Do While Not ThreadStopped
            Try
                ' Check to see if we need to stop
                If ThreadStopEvent.WaitOne(1, True) Then
                    ' We need to stop, set our break flag
                    ThreadStopped = True

                ElseIf _
                    mForceSnapshotEvent.WaitOne(0, True) OrElse _
                    Date.Compare(Date.Now, mNextCopyHostTableTime) >= 0 Then

                    ' Yes.  Check the timer flag
                    ' This round serves a pending request; left set, it would start a round on
                    ' every pass.
                    mForceSnapshotEvent.Reset()
                    If GetTableSnapshots() Then
                        ' After a full success the next snapshot is due 300000 ms later, which is
                        ' 5 minutes.
                        mNextCopyHostTableTime = Date.Now.AddMilliseconds(300000) ' 5-minutes
                    Else
                        ' If any table failed, or a connection could not open, retry after 30000
                        ' ms, which is 30 seconds.
                        mNextCopyHostTableTime = Date.Now.AddMilliseconds(30000) ' 30-seconds
                    End If
                Else
                    ' Sleeps at most 30 seconds. A stop or snapshot request wakes it early, and
                    ' then the loop checks again.
                    System.Threading.WaitHandle.WaitAny(WaitHandles, 30000, True)
                End If

            Catch ex As Exception
                ' Exceptions are logged and the loop keeps going. Only the stop event ends it.
                Log(LogLevel.Normal, "MainThread: Exception {0}", ex)
            End Try
        Loop

        Log(LogLevel.Normal, "Stopped - Monitoring Data Snapshot Timer")
    End Sub


    ' --[ Get Table Snapshots ]-------------------------------------------------------------------------'
    Public Function GetTableSnapshots() As Boolean
        ' Update our status
        mCopyingTables = True

        ' Copy the data from all the HOST tables
        Try
            ' Counts failed tables. The result is True only when none failed, and an empty table
            ' list also gives True.
            Dim ErrCount As Integer = 0

            ' Copy the Host Table to the Departure Pad Table in the CabineTRACK database
            SyncLock mLockObject
                ' The connection strings and table list are read under the lock, so they cannot
                ' change partway through a snapshot.
                ' Both connections are closed when the round ends, early returns included.
                Using SrcConn As New SqlClient.SqlConnection(mSrcSqlConnStr)
                    Try
                        SrcConn.Open()
                    Catch ex As Exception
                        Log(LogLevel.Minimal, "TABLE SNAPSHOT ERROR:  Error opening the source table connection, {0}", ex)
                        ' The outer Finally still runs on this early return, so CopyingTables is
                        ' cleared.
                        Return False
                    End Try

                    Using DstConn As New SqlClient.SqlConnection(mDstSqlConnStr)
                        Try
                            DstConn.Open()
                        Catch ex As Exception
                            Log(LogLevel.Minimal, "TABLE SNAPSHOT ERROR:  Error opening the destination table connection, {0}", ex)
                            Return False
                        End Try

                        ' Loop through our tables until they've all been copied
                        For Each TableName In mTableNames
                            ' Copy the table content, and check the return status
                            If GetTableSnapshot(SrcConn, DstConn, TableName) Then
                                ' The table copy succeeded
                            Else
                                ' The table copy failed.  Update our count and log the error
                                ErrCount += 1

                                ' One failed table does not stop the remaining tables from being copied.
                                Log(LogLevel.Normal, "Failed to Copy Table: {0}", TableName)
                            End If
                        Next
                    End Using
                End Using
            End SyncLock

            ' Check the status of our error count
            Return (ErrCount = 0)

        Catch ex As Exception
            Log(LogLevel.Normal, "Error while copying host tables, {0}", ex)

            Return False

        Finally
            ' Runs on every exit path, including early returns and exceptions.
            mCopyingTables = False
        End Try
    End Function    ' --[ End Get Table Snapshots ]-------------------------------------------


    ' --[ Get Table Snapshot ]--------------------------------------------------------------------------'
    ''' <summary>
    ''' Replaces the destination table's rows with the source table's rows, column by column by
    ''' name (columns that only one side has are left out). False, logged, when either table is
    ''' missing or a statement fails.
    ''' </summary>
    Protected Function GetTableSnapshot(ByVal SrcConn As SqlClient.SqlConnection, ByVal DstConn As SqlClient.SqlConnection, ByVal TableName As String) As Boolean
        Dim QuotedName As String = "[" & TableName.Replace("]", "]]") & "]"
        Try
            Dim DstColumns As New List(Of String)
            Using DstCmd As New SqlClient.SqlCommand("SELECT * FROM " & QuotedName & " WHERE 1 = 0", DstConn)
                Using Reader As SqlClient.SqlDataReader = DstCmd.ExecuteReader()
                    For i As Integer = 0 To Reader.FieldCount - 1
                        DstColumns.Add(Reader.GetName(i))
                    Next
                End Using
            End Using

            Dim Columns As New List(Of String)
            Dim Rows As New List(Of Object())
            Using SrcCmd As New SqlClient.SqlCommand("SELECT * FROM " & QuotedName, SrcConn)
                Using Reader As SqlClient.SqlDataReader = SrcCmd.ExecuteReader()
                    For i As Integer = 0 To Reader.FieldCount - 1
                        Columns.Add(Reader.GetName(i))
                    Next
                    While Reader.Read()
                        Dim Values(Reader.FieldCount - 1) As Object
                        Reader.GetValues(Values)
                        Rows.Add(Values)
                    End While
                End Using
            End Using

            Dim Copied As List(Of Integer) = Enumerable.Range(0, Columns.Count).Where(Function(i) DstColumns.Contains(Columns(i), StringComparer.OrdinalIgnoreCase)).ToList()
            Dim InsertSql As String = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", QuotedName,
                                                    String.Join(", ", Copied.Select(Function(i) "[" & Columns(i) & "]")),
                                                    String.Join(", ", Copied.Select(Function(i) "@p" & i)))

            Using DeleteCmd As New SqlClient.SqlCommand("DELETE FROM " & QuotedName, DstConn)
                DeleteCmd.ExecuteNonQuery()
            End Using
            For Each Row As Object() In Rows
                Using InsertCmd As New SqlClient.SqlCommand(InsertSql, DstConn)
                    For Each i As Integer In Copied
                        InsertCmd.Parameters.AddWithValue("@p" & i, Row(i))
                    Next
                    InsertCmd.ExecuteNonQuery()
                End Using
            Next

            Log(LogLevel.Info, "Table snapshot: {0} rows of {1} copied.", Rows.Count, TableName)
            Return True
        Catch ex As Exception
            Log(LogLevel.Minimal, "TABLE SNAPSHOT ERROR:  Error copying table {0}, {1}", TableName, ex.Message)
            Return False
        End Try
    End Function


End Class
End Namespace
