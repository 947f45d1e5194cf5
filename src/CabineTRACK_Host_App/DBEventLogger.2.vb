' Writes each log message to the database through the shared DBManager, and returns False whenever
' the write is skipped, the manager is missing or closed, or the write throws. A lock that is only
' tried, never waited on, plus a counter, keeps calls from blocking and from nesting.
Imports System.Threading
Imports RenleTro.Logger

Namespace CabineTRACK_Host_App
Public Class DBEventLogger
    Inherits Logger

#Region "Class Data Members"
    Private mLockObject As New Object
    Private mLogMsgFromDbCount As Integer
#End Region

#Region "Creation/Destruction"
    Public Sub New()
        MyBase.New(LogLevel.INFO)
        mLogMsgFromDbCount = 0
    End Sub

    Public Sub New(AltLogger As Logger)
        MyBase.New(AltLogger)
        mLogMsgFromDbCount = 0
    End Sub

    Public Sub New(LogLevel As LogLevel)
        MyBase.New(LogLevel)
        mLogMsgFromDbCount = 0
    End Sub

    Public Sub New(LogLevel As LogLevel, AltLogger As Logger)
        MyBase.New(LogLevel, AltLogger)
        mLogMsgFromDbCount = 0
    End Sub
#End Region

#Region "Protected Methods"
    Protected Overrides Function LogMessage(Timestamp As DateTime, Level As LogLevel, Fmt As String, ParamArray Params() As Object) As Boolean
        Dim Result As Boolean = False

        ' TryEnter does not wait, so a thread that finds another thread logging returns False at
        ' once and its message is dropped.
        If Monitor.TryEnter(mLockObject) Then
            ' Monitor is reentrant, so a nested call on the same thread, such as one made while
            ' the database query logs, passes TryEnter; the counter makes that call skip instead
            ' of recursing.
            If mLogMsgFromDbCount = 0 Then
                mLogMsgFromDbCount += 1
                Try
                    Dim DbMgr As DBManager

                    DbMgr = Utils.DBManager
                    If DbMgr IsNot Nothing Then
                        If DbMgr.IsOpen Then
                            ' Result becomes True only when the query reports success, and any
                            ' exception is swallowed below so logging never throws to the caller.
                            Result = DbMgr.QueryAddLogEvent(Timestamp, CInt(Level), String.Format(Fmt, Params))
                        End If
                    End If
                Catch ex As Exception
                End Try
                mLogMsgFromDbCount -= 1
            End If

            Monitor.Exit(mLockObject)
        End If

        Return Result
    End Function
#End Region

End Class
End Namespace
