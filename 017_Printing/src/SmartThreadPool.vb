Imports System.Threading

Namespace SmartThreadPool
    ''' <summary>
    ''' The scan's work-item pool. Each queued callback runs on a .NET pool thread; ActiveThreads
    ''' counts the callbacks running at the moment.
    ''' </summary>
    Public Class SmartThreadPool
        Private Shared _activeThreads As Integer

        Public Shared ReadOnly Property ActiveThreads() As Integer
            Get
                Return Thread.VolatileRead(_activeThreads)
            End Get
        End Property

        Public Shared Function QueueWorkItem(ByVal callback As WaitCallback, ByVal state As Object) As WorkItem
            Dim item As New WorkItem(callback, state)
            ThreadPool.QueueUserWorkItem(AddressOf item.Execute)
            Return item
        End Function

        ''' <summary>
        ''' An item that has not started is dropped and never runs. A running item is aborted when
        ''' abortExecution is True, and otherwise left to finish.
        ''' </summary>
        Public Shared Sub Cancel(ByVal item As WorkItem, ByVal abortExecution As Boolean)
            item.Cancel(abortExecution)
        End Sub

        Friend Shared Sub Started()
            Interlocked.Increment(_activeThreads)
        End Sub

        Friend Shared Sub Finished()
            Interlocked.Decrement(_activeThreads)
        End Sub
    End Class

    ''' <summary>One queued callback with its state.</summary>
    Public Class WorkItem
        Private ReadOnly _callback As WaitCallback
        Private ReadOnly _state As Object
        Private ReadOnly _syncRoot As New Object
        Private _thread As Thread
        Private _cancelled As Boolean
        Private _completed As Boolean

        Friend Sub New(ByVal callback As WaitCallback, ByVal state As Object)
            _callback = callback
            _state = state
        End Sub

        Public ReadOnly Property IsCanceled() As Boolean
            Get
                Return _cancelled
            End Get
        End Property

        Public ReadOnly Property IsCompleted() As Boolean
            Get
                Return _completed
            End Get
        End Property

        Friend Sub Execute(ByVal unused As Object)
            SyncLock _syncRoot
                If _cancelled Then Return
                _thread = Thread.CurrentThread
            End SyncLock
            SmartThreadPool.Started()
            Try
                _callback(_state)
            Catch ex As ThreadAbortException
                Thread.ResetAbort()
            Finally
                ' No lock here: Cancel may hold it while it aborts this thread.
                _thread = Nothing
                _completed = True
                SmartThreadPool.Finished()
            End Try
        End Sub

        Friend Sub Cancel(ByVal abortExecution As Boolean)
            SyncLock _syncRoot
                If _completed Then Return
                _cancelled = True
                If abortExecution AndAlso _thread IsNot Nothing Then _thread.Abort()
            End SyncLock
        End Sub
    End Class
End Namespace
