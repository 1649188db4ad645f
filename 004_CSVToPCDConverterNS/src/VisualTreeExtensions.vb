Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Media

''' <summary>
''' Searches of the visual tree the views use (the grid of a window, the expander of a grid). In the
''' root namespace, so the program's code finds them as extensions and as plain calls.
''' </summary>
Friend Module VisualTreeExtensions

    ''' <summary>All descendants of the element that are a T, depth first; none for Nothing.</summary>
    <Extension()>
    Public Iterator Function FindVisualChildren(Of T As DependencyObject)(parent As DependencyObject) As IEnumerable(Of T)
        If parent Is Nothing Then Return
        For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(parent) - 1
            Dim child As DependencyObject = VisualTreeHelper.GetChild(parent, i)
            Dim typed = TryCast(child, T)
            If typed IsNot Nothing Then Yield typed
            For Each descendant In FindVisualChildren(Of T)(child)
                Yield descendant
            Next
        Next
    End Function

    ''' <summary>The first descendant of the element that is a T; Nothing when there is none.</summary>
    <Extension()>
    Public Function FindVisualChildOfType(Of T As DependencyObject)(parent As DependencyObject) As T
        Return FindVisualChildren(Of T)(parent).FirstOrDefault()
    End Function

End Module
