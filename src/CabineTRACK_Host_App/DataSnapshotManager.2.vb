' Copies a list of tables from a source SQL Server database to a destination database on a
' background thread. ThreadMain loops until the stop event is set and runs GetTableSnapshots when
' a forced request is pending or the due time has passed. After success the next round is due in
' two minutes, and after any failure in one minute. The connection strings and table list share
' mLockObject with a running round, so changing them waits until that round ends.
Imports System.Data.SqlClient
Imports System.Threading
Imports RenleTro
Imports RenleTro.CabineTRACK.LordezoCALVENEX
Imports RenleTro.Logger
Imports RenleTro.Threading

Namespace CabineTRACK_Host_App
Public Class DataSnapshotManager
    Inherits ThreadManager

#Region "Class Data Members"
    Protected mLockObject As New Object
    ''' <summary>
    ''' Manual-reset, so a request from PerformDataSnapshotNow stays signalled until
    ''' GetTableSnapshots resets it at the start of a round.
    ''' </summary>
    Protected mForceSnapshotEvent As ManualResetEvent
    Protected mSrcSqlConnStr As String
    Protected mDstSqlConnStr As String
    Protected mTableNames As List(Of String)
    Protected mNextCopyHostTableTime As DateTime
    Protected mCopyingTables As Boolean = False
#End Region

#Region "Public Methods"
    Public Sub New(SrcSqlConnStr As String, DstSqlConnStr As String, Optional InitTableNames As List(Of String) = Nothing)
        mForceSnapshotEvent = New ManualResetEvent(False)
        SetSqlConnectionStrings(SrcSqlConnStr, DstSqlConnStr)
        SetTableNames(InitTableNames)
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "DataSnapshot"
        End Get
    End Property

    Public ReadOnly Property NextCopyHostTableTime As DateTime
        Get
            Return mNextCopyHostTableTime
        End Get
    End Property

    Public ReadOnly Property CopyingTables As Boolean
        Get
            Return mCopyingTables
        End Get
    End Property

    Public Sub SetSqlConnectionStrings(SrcSqlConnStr As String, DstSqlConnStr As String)
        SyncLock (mLockObject)
            mSrcSqlConnStr = SrcSqlConnStr
            mDstSqlConnStr = DstSqlConnStr
        End SyncLock
    End Sub

    ''' <summary>
    ''' Replaces the whole list, trimming names and dropping exact duplicates; Contains compares
    ''' case-sensitively, and a Nothing list leaves no tables to copy.
    ''' </summary>
    Public Sub SetTableNames(TableNames As List(Of String))
        SyncLock (mLockObject)
            mTableNames = New List(Of String)
            If TableNames IsNot Nothing Then
                For Each TableName In TableNames
                    TableName = TableName.Trim
                    If Not mTableNames.Contains(TableName) Then
                        mTableNames.Add(TableName)
                    End If
                Next
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Names added here are not trimmed, so " X" and "X" are kept as separate entries.
    ''' </summary>
    Public Sub AddTable(TableName As String)
        SyncLock (mLockObject)
            If Not mTableNames.Contains(TableName) Then
                mTableNames.Add(TableName)
            End If
        End SyncLock
    End Sub

    Public Sub PerformDataSnapshotNow()
        mForceSnapshotEvent.Set()
    End Sub
#End Region

#Region "Private Methods"
    Protected Overrides Sub ThreadMain()
        Logger.Log(LogLevel.INFO, "{0} thread started", Name)

        Dim Done As Boolean
        Dim [Handles](1) As WaitHandle
        [Handles](0) = ThreadStopEvent
        [Handles](1) = mForceSnapshotEvent
        Done = False
        ' The first automatic round falls a minute after start, unless a forced request comes
        ' sooner.
        mNextCopyHostTableTime = DateTime.Now.AddMinutes(1)
        Do
            Try
                ' Stop is tested first, so a stop request wins over a pending snapshot.
                If ThreadStopEvent.WaitOne(0, True) Then
                    Done = True
                ElseIf Not mForceSnapshotEvent.WaitOne(0, True) AndAlso (DateTime.Now < mNextCopyHostTableTime) Then
                    WaitHandle.WaitAny([Handles], 60000, True)
                ElseIf Not GetTableSnapshots() Then
                    mNextCopyHostTableTime = DateTime.Now.AddMinutes(1)
                Else
                    mNextCopyHostTableTime = DateTime.Now.AddMinutes(2)
                End If

            Catch ex As Exception
                ' Unexpected errors are logged and the loop pauses 3 s before retrying, so a
                ' lasting fault does not spin the thread.
                Logger.Log(LogLevel.ERROR, "Error in {0} thread: {1}", Name, ex)
                ThreadUtils.SleepAbortable(3000)
            End Try
        Loop While Not Done

        Logger.Log(LogLevel.INFO, "{0} thread stopped", Name)
    End Sub

    ''' <summary>
    ''' Returns True only when both connections open and every table copies, so an empty list gives
    ''' True. A connection failure returns False before any table is tried, while a failed table is
    ''' counted and the rest are still copied.
    ''' </summary>
    Public Function GetTableSnapshots() As Boolean
        Try
            Dim Result As Boolean
            Dim NumFailed As Integer
            Dim SrcSqlConn As SqlConnection
            Dim DstSqlConn As SqlConnection

            mCopyingTables = True
            ' This round serves a pending request; left set, it would start a round on every pass.
            mForceSnapshotEvent.Reset()
            NumFailed = 0
            ' The lock is held for the whole round, so the connection strings and table list stay
            ' fixed during the copy and no edit to mTableNames can break the For Each.
            SyncLock (mLockObject)
                Try
                    SrcSqlConn = ConnectToSqlServer(mSrcSqlConnStr)
                Catch ex As Exception
                    Logger.Log(LogLevel.ERROR, "Can't connect to source database: {0}", ex)
                    Return False
                End Try
                Try
                    DstSqlConn = ConnectToSqlServer(mDstSqlConnStr)
                Catch ex As Exception
                    Logger.Log(LogLevel.ERROR, "Can't connect to destination database: {0}", ex)
                    Return False
                End Try

                For Each TableName In mTableNames
                    Result = CreateTableCopy(SrcSqlConn, DstSqlConn, TableName)
                    If Not Result Then
                        NumFailed += 1
                        Logger.Log(LogLevel.WARNING, "Failed to copy '{0}' table to destination database", TableName)
                    End If
                Next

            End SyncLock

            Return (NumFailed = 0)

        Catch ex As Exception
            Logger.Log(LogLevel.ERROR, "Error copying table to destination database: {0}", ex)
            Return False
        Finally
            ' Cleared in Finally so the flag drops on every exit, including the early returns.
            mCopyingTables = False
        End Try
    End Function
#End Region

End Class
End Namespace
