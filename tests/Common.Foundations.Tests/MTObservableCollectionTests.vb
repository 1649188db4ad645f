Imports System.Collections.Specialized
Imports Common.MTObservableCollection

Public Class MTObservableCollectionTests

    ''' <summary>Like the 004 collections: overrides the hooks and keeps a flag in step with Count.</summary>
    Private Class FlaggedCollection
        Inherits MTObservableCollection(Of String)
        Public Property HasItems As Boolean
        Public ReadOnly Log As New List(Of String)
        ''' <summary>
        ''' The base insert runs first, so Count already includes the new item when the flag is set.
        ''' </summary>
        Protected Overrides Sub InsertItem(index As Integer, item As String)
            MyBase.InsertItem(index, item)
            Log.Add("insert " & item)
            HasItems = Count > 0
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            ' The item is read before the base removal, because afterwards the index holds another
            ' item or lies past the end.
            Log.Add("remove " & Me(index))
            MyBase.RemoveItem(index)
            HasItems = Count > 0
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Log.Add("clear")
            HasItems = False
        End Sub
    End Class

    <Fact>
    Public Sub Changes_GoThroughTheHooks_AndAreReported()
        Dim c As New FlaggedCollection
        Dim actions As New List(Of NotifyCollectionChangedAction)
        ' The expected actions show that Remove goes through the RemoveItem hook and that Clear
        ' raises one Reset, not a Remove for each item.
        AddHandler c.CollectionChanged, Sub(s, e) actions.Add(e.Action)
        c.Add("a") : c.Add("b") : c.Remove("a")
        ' After a is removed, b is still in the collection, so the flag stays true.
        Assert.True(c.HasItems)
        c.Clear()
        Assert.False(c.HasItems)
        Assert.Equal({"insert a", "insert b", "remove a", "clear"}, c.Log)
        Assert.Equal(New NotifyCollectionChangedAction() {NotifyCollectionChangedAction.Add, NotifyCollectionChangedAction.Add, NotifyCollectionChangedAction.Remove, NotifyCollectionChangedAction.Reset}, actions.ToArray())
    End Sub

    ''' <summary>Stands in for the UI thread's context: records each posted callback and runs it on its own thread.</summary>
    Private Class RecordingContext
        Inherits SynchronizationContext
        ''' <summary>
        ''' A background thread does not keep the test process alive while the loop waits for more
        ''' work.
        ''' </summary>
        Public ReadOnly UiThread As New Thread(AddressOf Loop_) With {.IsBackground = True}
        ''' <summary>
        ''' GetConsumingEnumerable blocks while the queue is empty and runs the callbacks in order
        ''' on UiThread.
        ''' </summary>
        Private ReadOnly _Queue As New Concurrent.BlockingCollection(Of Action)
        Public Sub New()
            UiThread.Start()
        End Sub
        Private Sub Loop_()
            For Each a In _Queue.GetConsumingEnumerable()
                a()
            Next
        End Sub
        Public Overrides Sub Send(d As SendOrPostCallback, state As Object)
            ' A call already on UiThread runs inline. Queuing it would make the thread wait for
            ' work that only it can run.
            If Thread.CurrentThread Is UiThread Then d(state) : Exit Sub
            ' Other threads queue the callback and block until it has run, so Send stays
            ' synchronous.
            Using done As New ManualResetEventSlim
                _Queue.Add(Sub()
                               d(state)
                               done.Set()
                           End Sub)
                done.Wait()
            End Using
        End Sub
        ''' <summary>
        ''' Because Send waits for the callback, the result captured in the closure is set before
        ''' Run returns it.
        ''' </summary>
        Public Function Run(Of T)(f As Func(Of T)) As T
            Dim result As T
            Send(Sub(s) result = f(), Nothing)
            Return result
        End Function
    End Class

    <Fact>
    Public Sub ChangeFromAWorker_IsReportedOnTheThreadThatCreatedTheCollection()
        Dim ui As New RecordingContext
        ' The collection is created on the "UI" thread with its context installed, as WPF does.
        Dim c = ui.Run(Function()
                           ' The context is installed on UiThread itself, so it is the current
                           ' context while the collection is constructed there.
                           SynchronizationContext.SetSynchronizationContext(ui)
                           Return New MTObservableCollection(Of Integer)
                       End Function)
        Dim reportedOn As Thread = Nothing
        Dim countSeen As Integer = -1
        AddHandler c.CollectionChanged, Sub(s, e)
                                            reportedOn = Thread.CurrentThread
                                            countSeen = c.Count
                                        End Sub
        ' The assertions right after Wait expect the handler to have run on UiThread before Add
        ' returned. A count of 1 shows the item was already stored when the event was raised.
        Task.Run(Sub() c.Add(7)).Wait()
        Assert.Same(ui.UiThread, reportedOn)
        Assert.Equal(1, countSeen)
    End Sub

    <Fact>
    Public Sub WithoutContext_ChangesAreReportedOnTheChangingThread()
        ' The collection is created on a pool thread with no context installed, so there is no UI
        ' thread to report on.
        Dim c = Task.Run(Function() New MTObservableCollection(Of Integer)).Result
        Dim reportedOn As Thread = Nothing
        AddHandler c.CollectionChanged, Sub(s, e) reportedOn = Thread.CurrentThread
        c.Add(1)
        ' With no context, the event is raised on the thread that made the change, here the test
        ' thread.
        Assert.Same(Thread.CurrentThread, reportedOn)
    End Sub

End Class
