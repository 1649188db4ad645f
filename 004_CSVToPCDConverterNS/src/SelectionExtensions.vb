Imports System.Runtime.CompilerServices
Imports System.Windows.Controls

''' <summary>
''' Keeps a view model's list of selected rows in step with a grid's selection, for the panes whose
''' commands read such a list (UcMappen, UcESFMatchCAD).
''' </summary>
Friend Module SelectionExtensions

    ''' <summary>Removes the rows the change deselected from Selected and adds those it selected.</summary>
    <Extension()>
    Public Sub FollowSelection(Of T)(Selected As ICollection(Of T), e As SelectionChangedEventArgs)
        For Each item As T In e.RemovedItems
            Selected.Remove(item)
        Next
        For Each item As T In e.AddedItems
            Selected.Add(item)
        Next
    End Sub

End Module
