Imports System.Collections.Concurrent
Imports System.Threading

Namespace Common.BasisKlassen.StaThreading

    ''' <summary>
    ''' Runs tasks on a fixed number of single-threaded-apartment threads, for work with COM objects that
    ''' must live in an STA. Dispose lets the queued tasks finish and ends the threads.
    ''' </summary>
    Public NotInheritable Class StaTaskScheduler
        Inherits TaskScheduler
        Implements IDisposable

        ''' <summary>
        ''' The queue that all worker threads drain. It is not ReadOnly because Dispose sets it to
        ''' Nothing, and a second Dispose call sees that and returns at once.
        ''' </summary>
        Private _Tasks As BlockingCollection(Of Task) = New BlockingCollection(Of Task)()
        Private ReadOnly _Threads As List(Of Thread)

        Public Sub New(numberOfThreads As Integer)
            If numberOfThreads < 1 Then Throw New ArgumentOutOfRangeException(NameOf(numberOfThreads))
            _Threads = Enumerable.Range(0, numberOfThreads).Select(
                Function(i)
                    ' Each worker blocks on GetConsumingEnumerable while the queue is empty. The
                    ' loop ends once CompleteAdding has been called and the queue is drained, and
                    ' the thread then exits.
                    Dim t As New Thread(Sub()
                                            For Each tsk In _Tasks.GetConsumingEnumerable()
                                                TryExecuteTask(tsk)
                                            Next
                                        End Sub) With {.IsBackground = True, .Name = "StaTaskScheduler " & i}
                    ' The apartment state must be set before Start, so all threads are built first
                    ' and started together afterwards.
                    t.SetApartmentState(ApartmentState.STA)
                    Return t
                End Function).ToList()
            _Threads.ForEach(Sub(t) t.Start())
        End Sub

        ''' <summary>
        ''' This equals the thread count, so New StaTaskScheduler(2) runs at most two tasks at the
        ''' same time.
        ''' </summary>
        Public Overrides ReadOnly Property MaximumConcurrencyLevel As Integer
            Get
                Return _Threads.Count
            End Get
        End Property

        Protected Overrides Sub QueueTask(task As Task)
            _Tasks.Add(task)
        End Sub

        Protected Overrides Function GetScheduledTasks() As IEnumerable(Of Task)
            Return _Tasks.ToArray()
        End Function

        ''' <summary>
        ''' A task may run inline only on one of this scheduler's own STA threads. Returning False
        ''' leaves it to a worker, so it never runs in another apartment.
        ''' </summary>
        Protected Overrides Function TryExecuteTaskInline(task As Task, taskWasPreviouslyQueued As Boolean) As Boolean
            Return _Threads.Contains(Thread.CurrentThread) AndAlso TryExecuteTask(task)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If _Tasks Is Nothing Then Exit Sub
            ' CompleteAdding lets the workers finish the tasks already queued and then leave their
            ' loops, which is what allows Join to return.
            _Tasks.CompleteAdding()
            For Each t In _Threads
                ' The current thread is skipped because a thread joining itself would block
                ' forever when Dispose is called from inside a task on this scheduler.
                If t IsNot Thread.CurrentThread Then t.Join()
            Next
            _Tasks.Dispose()
            _Tasks = Nothing
        End Sub

    End Class

End Namespace
