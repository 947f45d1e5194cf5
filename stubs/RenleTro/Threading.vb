' Stand-in for the maker's class library (threading part), which can't be had: called members only.

Namespace RenleTro.Threading

    ''' <summary>
    ''' Runs ThreadMain on a background thread of its own. One stop event serves the subclasses
    ''' under each of the names they use for it.
    ''' </summary>
    Public MustInherit Class ThreadManager

        ''' <summary>A WaitForExit timeout that only checks whether the thread has ended.</summary>
        Public Const DO_NOT_WAIT As Integer = 0

        Private Shared ReadOnly mManagers As New List(Of ThreadManager)

        Private ReadOnly mStopEvent As New ManualResetEvent(False)
        Private mThread As Thread

        Public Overridable ReadOnly Property Name As String
            Get
                Return Me.GetType().Name
            End Get
        End Property

        Protected MustOverride Sub ThreadMain()

        Public ReadOnly Property ShutdownEvent As ManualResetEvent
            Get
                Return mStopEvent
            End Get
        End Property

        Public ReadOnly Property ExitEvent As ManualResetEvent
            Get
                Return mStopEvent
            End Get
        End Property

        Public ReadOnly Property ShutdownHandle As ManualResetEvent
            Get
                Return mStopEvent
            End Get
        End Property

        Public ReadOnly Property ThreadStopEvent As ManualResetEvent
            Get
                Return mStopEvent
            End Get
        End Property

        Public ReadOnly Property IsRunning As Boolean
            Get
                Dim t As Thread = mThread
                Return t IsNot Nothing AndAlso t.IsAlive
            End Get
        End Property

        Public Sub Start()
            SyncLock mManagers
                If IsRunning Then Return
                mStopEvent.Reset()
                mThread = New Thread(AddressOf Run)
                mThread.IsBackground = True
                mThread.Name = Name
                mManagers.Add(Me)
                mThread.Start()
            End SyncLock
        End Sub

        ''' <summary>Sets the stop event; ThreadMain is expected to return when it sees it.</summary>
        Public Sub [Stop]()
            If mStopEvent.WaitOne(0) Then Return
            mStopEvent.Set()
            Try
                OnShutdownEventSet()
            Catch ex As Exception
                Log(Logger.LogLevel.Warning, "{0}: error while stopping: {1}", Name, ex.Message)
            End Try
        End Sub

        ''' <summary>True when the thread has ended within the timeout (0 only checks).</summary>
        Public Function WaitForExit(ByVal TimeoutMs As Integer) As Boolean
            Dim t As Thread = mThread
            If t Is Nothing OrElse t Is Thread.CurrentThread Then Return True
            Return t.Join(TimeoutMs)
        End Function

        ''' <summary>Stops the given managers first, in order, then every other one still running.</summary>
        Public Shared Sub StopAll(ByVal TimeoutMs As Integer, ByVal ParamArray First() As ThreadManager)
            Dim deadline As DateTime = DateTime.Now.AddMilliseconds(TimeoutMs)
            Dim order As New List(Of ThreadManager)
            If First IsNot Nothing Then
                order.AddRange(First.Where(Function(m) m IsNot Nothing))
            End If
            SyncLock mManagers
                order.AddRange(mManagers.Where(Function(m) Not order.Contains(m)))
            End SyncLock
            For Each manager As ThreadManager In order
                manager.Stop()
                Dim left As Integer = CInt(Math.Max(0, (deadline - DateTime.Now).TotalMilliseconds))
                manager.WaitForExit(left)
            Next
        End Sub

        ''' <summary>Called on the stopping thread right after the stop event is set.</summary>
        Protected Overridable Sub OnShutdownEventSet()
        End Sub

        ''' <summary>Waits up to the timeout for the stop event; True when it is set.</summary>
        Protected Function ManageShutdownMsgQueue(ByVal TimeoutMs As Integer) As Boolean
            Return mStopEvent.WaitOne(TimeoutMs)
        End Function

        Protected Function Log() As Logger
            Return LogWriter
        End Function

        Protected Sub Log(ByVal Level As Logger.LogLevel, ByVal Fmt As String, ByVal ParamArray Params() As Object)
            Logger.Log(Level, Fmt, Params)
        End Sub

        Private Shared ReadOnly LogWriter As New Logger()

        Private Sub Run()
            Try
                ThreadMain()
            Catch ex As ThreadAbortException
            Catch ex As Exception
                Log(Logger.LogLevel.Error, "{0}: thread ended by an exception: {1}", Name, ex)
            Finally
                SyncLock mManagers
                    mManagers.Remove(Me)
                End SyncLock
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' A bounded FIFO queue that is itself a wait handle, signalled while it holds items.
    ''' </summary>
    Public Class BlockingQueue(Of T)
        Inherits System.Threading.WaitHandle

        Private ReadOnly mItems As New Queue(Of T)
        Private ReadOnly mCapacity As Integer
        Private ReadOnly mHasItems As New ManualResetEvent(False)

        Public Sub New(ByVal Capacity As Integer)
            mCapacity = Capacity
            Me.SafeWaitHandle = mHasItems.SafeWaitHandle
        End Sub

        Public ReadOnly Property WaitHandle As System.Threading.WaitHandle
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                SyncLock mItems
                    Return mItems.Count
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property HasItem As Boolean
            Get
                Return Count > 0
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Count = 0
            End Get
        End Property

        ''' <summary>False, and the item dropped, when the queue is full.</summary>
        Public Function Enqueue(ByVal Item As T) As Boolean
            SyncLock mItems
                If mItems.Count >= mCapacity Then Return False
                mItems.Enqueue(Item)
                mHasItems.Set()
                Return True
            End SyncLock
        End Function

        ''' <summary>The oldest item, or the type's default when the queue is empty.</summary>
        Public Function Dequeue() As T
            SyncLock mItems
                If mItems.Count = 0 Then Return Nothing
                Dim item As T = mItems.Dequeue()
                If mItems.Count = 0 Then mHasItems.Reset()
                Return item
            End SyncLock
        End Function

    End Class

    Public NotInheritable Class Utility

        ''' <summary>Names the calling thread after the manager, where it has no name yet.</summary>
        Public Shared Sub SetThreadName(ByVal Manager As ThreadManager)
            If Thread.CurrentThread.Name Is Nothing Then Thread.CurrentThread.Name = Manager.Name
        End Sub

        ''' <summary>A thread's name can be set once only, so this just logs the end of its use.</summary>
        Public Shared Sub ClearThreadName(ByVal Manager As ThreadManager)
            Logger.Log(Logger.LogLevel.Debug, "{0}: thread finished.", Manager.Name)
        End Sub

    End Class

    Public NotInheritable Class Infrastructure

        ''' <summary>Stops every service thread and closes the application's forms.</summary>
        Public Shared Sub ShutdownApp()
            Logger.Log(Logger.LogLevel.Error, "Application shutdown requested.")
            ThreadPool.QueueUserWorkItem(Sub(state)
                                             ThreadManager.StopAll(5000)
                                             System.Windows.Forms.Application.Exit()
                                         End Sub)
        End Sub

    End Class

End Namespace
