' Runs a callback once after a fixed delay. Start arms a timer only if none exists, Stop disposes
' and clears it, and Reset chains both to restart the countdown.
Imports System.Threading

Namespace CabineTRACK_Host_App
Public Class StartStopTimer
    Implements IDisposable

    Protected mCallback As TimerCallback
    Protected mPeriod As TimeSpan
    Protected mTimer As Timer

    Public Sub New(ByVal Callback As TimerCallback, ByVal Period As TimeSpan)
        mCallback = Callback
        mPeriod = Period
    End Sub

    Public Sub Reset()
        [Stop]()
        Start()
    End Sub

    Public Sub [Stop]()
        If mTimer IsNot Nothing Then
            mTimer.Dispose()
            mTimer = Nothing
        End If
    End Sub

    Public Sub [Start]()
        ' A period of -1 turns off repeats, so the callback fires only once. For example, 1.5
        ' seconds becomes a due time of 1500 ms.
        If mTimer Is Nothing Then mTimer = New Timer(mCallback, Nothing, CInt(mPeriod.TotalMilliseconds), -1)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mTimer IsNot Nothing Then mTimer.Dispose()
    End Sub
End Class
End Namespace
