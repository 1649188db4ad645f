Imports System.Windows
Imports System.Windows.Media

Namespace Common.Helper

    ''' <summary>Walks of the visual tree for list items (imported as Common.Helper.ListBoxHelper).</summary>
    Public NotInheritable Class ListBoxHelper

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The nearest element of type T above child in the visual tree (child itself is not
        ''' considered); Nothing when the root is reached without one.
        ''' </summary>
        Public Shared Function FindAncestor(Of T As DependencyObject)(child As DependencyObject) As T
            Dim current As DependencyObject = If(child Is Nothing, Nothing, VisualTreeHelper.GetParent(child))
            While current IsNot Nothing
                Dim found As T = TryCast(current, T)
                If found IsNot Nothing Then Return found
                current = VisualTreeHelper.GetParent(current)
            End While
            Return Nothing
        End Function

    End Class

End Namespace
