' An observable collection that disposes the items it drops. When an element is replaced, removed
' or cleared, the old element is disposed only if it implements IDisposable, is not the very
' object put in its place, and no longer appears anywhere else in the collection. It also holds a
' workspace view model reference, given at construction, for code that reaches the workspace
' through the collection.
Imports System.Collections.ObjectModel

Namespace ViewModel
Public Class FilesCollection
    Inherits ObservableCollection(Of Object)

    Private _AvalonWorkspaceView As ViewModel_Workspace
    Public Property AvalonWorkspaceView As ViewModel_Workspace
        Get
            Return _AvalonWorkspaceView
        End Get
        Set(ByVal value As ViewModel_Workspace)
            _AvalonWorkspaceView = value
        End Set
    End Property

    Public Sub New(_AvalonWorkspaceView As ViewModel_Workspace)
        AvalonWorkspaceView = _AvalonWorkspaceView
    End Sub

    ''' <summary>
    ''' Inserting takes no ownership step of its own; disposal happens only when an item leaves
    ''' through SetItem, RemoveItem or ClearItems.
    ''' </summary>
    Protected Overrides Sub InsertItem(index As Integer, item As Object)
        MyBase.InsertItem(index, item)
    End Sub

    Protected Overrides Sub SetItem(index As Integer, item As Object)
        Dim removedItem As Object = Nothing
        ' The old item is read before the base call, because after replacement or removal it can
        ' no longer be found at that index.
        If index >= 0 AndAlso index < Me.Count Then
            removedItem = MyBase.Item(index)
        End If
        MyBase.SetItem(index, item)
        DisposeIfOwned(removedItem, item)
    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
        Dim removedItem As Object = Nothing
        If index >= 0 AndAlso index < Me.Count Then
            removedItem = MyBase.Item(index)
        End If
        MyBase.RemoveItem(index)
        DisposeIfOwned(removedItem, Nothing)
    End Sub

    Protected Overrides Sub ClearItems()
        ' The items are copied before the base clear so they can still be disposed afterwards; by
        ' then the collection is empty, so the Contains check in DisposeIfOwned passes for each of
        ' them.
        Dim oldItems As Object() = Me.ToArray()
        MyBase.ClearItems()
        For Each oldItem As Object In oldItems
            DisposeIfOwned(oldItem, Nothing)
        Next
    End Sub

    Private Sub DisposeIfOwned(removed As Object, replacement As Object)
        ' The Contains check keeps shared items alive. For example, if the same item sits at index
        ' 0 and index 2 and index 0 is removed, it is still found at its other position and is not
        ' disposed.
        If removed IsNot Nothing AndAlso Not Object.ReferenceEquals(removed, replacement) AndAlso Not Me.Contains(removed) Then
            Dim disposableItem As IDisposable = TryCast(removed, IDisposable)
            If disposableItem IsNot Nothing Then
                disposableItem.Dispose()
            End If
        End If
    End Sub

End Class
End Namespace
