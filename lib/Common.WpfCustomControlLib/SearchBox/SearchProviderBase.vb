Imports System.Collections.Specialized

Namespace SearchBox

    ''' <summary>
    ''' Marks the view models a search box can offer as suggestions.
    ''' </summary>
    Public Interface ISearchableFeature
    End Interface

    ''' <summary>
    ''' Supplies the suggestions of a search box. A derived class builds the list of candidates
    ''' (BuildSnapshot); the list is kept until the collection it names as change notifier reports a
    ''' change, and is then built again on the next search.
    ''' </summary>
    Public MustInherit Class SearchProviderBase(Of T As ISearchableFeature)

        Private ReadOnly _lock As New Object
        Private _snapshot As List(Of T)
        Private _notifier As INotifyCollectionChanged

        ''' <summary>
        ''' Whether comments are searched too; set by the derived class from its settings.
        ''' </summary>
        Public Property SearchOnComments As Boolean

        ''' <summary>
        ''' The candidates in the order to offer them, or Nothing while none can be built yet.
        ''' changeNotifier returns the collection whose changes make the list out of date.
        ''' </summary>
        Protected MustOverride Function BuildSnapshot(ByRef changeNotifier As INotifyCollectionChanged) As List(Of T)

        ''' <summary>
        ''' The candidates whose text contains query (ignoring case), in snapshot order. An empty
        ''' query gives all candidates.
        ''' </summary>
        Public Function GetSuggestions(query As String) As List(Of T)
            Dim candidates = GetSnapshot()
            If candidates Is Nothing Then Return New List(Of T)
            If String.IsNullOrEmpty(query) Then Return candidates.ToList()
            Return candidates.Where(Function(c) c IsNot Nothing AndAlso c.ToString().IndexOf(query, StringComparison.OrdinalIgnoreCase) >= 0).ToList()
        End Function

        Private Function GetSnapshot() As List(Of T)
            SyncLock _lock
                If _snapshot Is Nothing Then
                    Dim notifier As INotifyCollectionChanged = Nothing
                    _snapshot = BuildSnapshot(notifier)
                    If _notifier IsNot notifier Then
                        If _notifier IsNot Nothing Then RemoveHandler _notifier.CollectionChanged, AddressOf OnSourceChanged
                        _notifier = notifier
                        If _notifier IsNot Nothing Then AddHandler _notifier.CollectionChanged, AddressOf OnSourceChanged
                    End If
                End If
                Return _snapshot
            End SyncLock
        End Function

        Private Sub OnSourceChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            SyncLock _lock
                _snapshot = Nothing
            End SyncLock
        End Sub

    End Class

End Namespace
